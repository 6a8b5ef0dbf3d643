' Shared helpers for the AI strategy blocks (conditional learning, genetic algorithm and neural
' net). Input definitions move between DataTables and a Collection of TypeInput keyed by input
' number. Each input formula is saved as a VBA script and compiled, and per-record data arrays are
' then filled by running those scripts or system objects on data providers shifted by symbol and
' timeframe. InitInputs builds the collection that UploadData, DisabledGenesStatement and
' GetInputTypes read, and UpdateAIDataTables writes it back; the scripts that
' CalculateInputForRecord runs by name must first be saved by SaveInputScripts with the same base
' name and 1-based numbering. Other helpers pick the training window, record voted signals, score
' a candidate trade, load and save stops, and upgrade older database layouts in place. Exceptions
' that pass FilterNativeException are logged through LogError, and the member then returns its
' type's default value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSVBA
Imports OSIndi

Public Module modAIUtils

#Region " Public Types "

  ''' <summary>
  ''' Flat, serializable record of one input's settings. The system parameters are held as a plain
  ''' Single array instead of a live system object, so it can be serialized.
  ''' </summary>
  <Serializable()> Public Structure TypeInputCopy
    Public sFormula As String
    Public sCondition As String
    Public sProgID As String
    ''' <summary>
    ''' Parameter values of a system-type input, by parameter index.
    ''' </summary>
    Public afParameters() As Single
    ''' <summary>
    ''' Index of the system measurement to read; InitInputs uses -1 to mean the system's raw signals
    ''' rather than a measurement.
    ''' </summary>
    Public nIndexSystemMeas As Integer
    Public sSymbol As String
    Public nTimeframe As Integer
    Public bDynamic As Boolean
    ''' <summary>
    ''' Number of bars a system signal is held after it fires; LoadSystem applies it.
    ''' </summary>
    Public nTolerance As Integer
    Public nSignal As OSUtility.enuAISignalType
    Public bRequired As Boolean
    Public bFrequencyDomain As Boolean
    Public sFrequencyDomain As String
    Public nFrequencyDomain As Integer
    Public nType As OSUtility.enuAIMeasurementType
  End Structure

#End Region

  ''' <summary>
  ''' Rebuilds colInputs from the inputs table, creating one TypeInput per row, in row order. For
  ''' system-type rows it also creates the system object and loads its parameters from
  ''' dtSystemParams, matching rows on the Number column. Which columns are read depends on nAIType
  ''' and, for the genetic algorithm, on bDataFilters, so the table must hold the columns for that
  ''' combination. A new collection is assigned first, so an empty table returns an empty
  ''' collection, and an error part way leaves the rows added before it.
  ''' </summary>
  Public Sub InitInputs(ByVal dtInputs As DataTable, ByVal dtSystemParams As DataTable, _
                        ByVal nAIType As OSUtility.enuAIType, ByVal bDataFilters As Boolean, _
                        ByRef colInputs As Collection)
    ' *******************************************************************************************
    ' Loads Inputs and all System parameters.
    ' Uses a Collection for storing the Parameters array.
    ' *******************************************************************************************
    Dim sNativeInfo As String = String.Empty
    ' Input number; it becomes the collection key and the filter value for the system parameter
    ' rows.
    Dim nNumber As Integer
    ' Declared outside the loop and reassigned per row by one of the two TypeInput constructors.
    Dim tInput As TypeInput
    Dim nParam As Integer, nInput As Integer
    Dim sMeasurement As String, sCondition As String
    Dim sProgID As String, sClassName As String, sUserSymbol As String
    Dim nTimeframe As Integer
    Dim bDynamic As Boolean, nTolerance As Integer
    Dim oSystem As CSystemBase
    Dim dvParams As DataView
    Dim nIndexSystemMeas As Integer
    Dim nSignal As OSUtility.enuAISignalType
    Dim nType As OSUtility.enuAIMeasurementType
    Dim bRequired As Boolean
    Dim bFrequencyDomain As Boolean
    ' These genetic-algorithm fields are assigned only for genetic-algorithm tables without data
    ' filters. Otherwise they keep their zero or False defaults, and those defaults go into every
    ' TypeInput.
    Dim sFrequencyDomain As String, nFrequencyDomain As Integer, bDisabledLong As Boolean, bDisabledShort As Boolean
    Dim bPreserveGeneLong As Boolean, bPreserveGeneShort As Boolean
    Dim nIterationsLong As Integer, nIterationsShort As Integer, nUsedLong As Integer, nUsedShort As Integer
    Dim nRemovedLong As Integer, nRemovedShort As Integer
    Dim dDeltaFitnessLong As Double, dDeltaFitnessShort As Double
    Dim dFDStDevLong As Double, dFDstDevShort As Double, dDFNormLong As Double, dDFNormShort As Double
    Dim dDeltaPPTLong As Double, dDeltaPPTShort As Double, dStdevPPTLong As Double, dStdevPPTShort As Double
    Dim dDeltaHRLong As Double, dDeltaHRShort As Double, dStdevHRLong As Double, dStdevHRShort As Double
    Dim dDeltaECLong As Double, dDeltaECShort As Double, dStdevECLong As Double, dStdevECShort As Double
    ' Filled only when a neural-net table has binning columns; otherwise it stays at its default
    ' and every input carries that.
    Dim tBinSettings As OSUtility.TypeBinSettings

    Try

      ' Replaced, not appended to: any inputs the caller held before are dropped.
      colInputs = New Collection()

      For nInput = 0 To dtInputs.Rows.Count - 1

        ' Columns common to every AI type. A DBNull in any of them makes the conversion throw,
        ' which ends the load through the Catch.
        nNumber = CInt(dtInputs.Rows(nInput).Item("Number"))
        sUserSymbol = CStr(dtInputs.Rows(nInput).Item("Symbol"))
        nTimeframe = CInt(dtInputs.Rows(nInput).Item("Timeframe"))
        bDynamic = CBool(dtInputs.Rows(nInput).Item("Dynamic"))
        nTolerance = CInt(dtInputs.Rows(nInput).Item("Tolerance"))
        nSignal = CType(dtInputs.Rows(nInput).Item("Signal"), OSUtility.enuAISignalType)
        nType = CType(dtInputs.Rows(nInput).Item("Type"), OSUtility.enuAIMeasurementType)
        sMeasurement = CStr(dtInputs.Rows(nInput).Item("Measurement"))
        ' The AI type decides which extra columns exist in the table, so each case reads only its
        ' own columns.
        Select Case nAIType
          Case OSUtility.enuAIType.eConditionalLearning
            ' Only conditional-learning tables have a Condition column; for the other types
            ' sCondition stays Nothing.
            sCondition = CStr(dtInputs.Rows(nInput).Item("Condition"))
          Case OSUtility.enuAIType.eGeneticAlgorithm
            ' Req marks an input that is still uploaded when data filters are in use (see
            ' UploadData).
            bRequired = CBool(dtInputs.Rows(nInput).Item("Req"))
            ' Data-filter tables hold only the basic columns, so the frequency-domain and gene
            ' statistics are read only for the main gene table.
            If Not bDataFilters Then
              bFrequencyDomain = CBool(dtInputs.Rows(nInput).Item("FrequencyDomain"))
              ' FDFormula may hold a null, so it goes through ScreenForNull with an empty-string
              ' default before CStr.
              sFrequencyDomain = CStr(modDBUtils.ScreenForNull(dtInputs.Rows(nInput).Item("FDFormula"), ""))
              nFrequencyDomain = CInt(dtInputs.Rows(nInput).Item("FDParent"))
              bDisabledLong = CBool(dtInputs.Rows(nInput).Item("DisabledLong"))
              bDisabledShort = CBool(dtInputs.Rows(nInput).Item("DisabledShort"))
              bPreserveGeneLong = CBool(dtInputs.Rows(nInput).Item("PreserveGeneLong"))
              bPreserveGeneShort = CBool(dtInputs.Rows(nInput).Item("PreserveGeneShort"))
              nIterationsLong = CInt(dtInputs.Rows(nInput).Item("IterationsLong"))
              nIterationsShort = CInt(dtInputs.Rows(nInput).Item("IterationsShort"))
              nUsedLong = CInt(dtInputs.Rows(nInput).Item("UsedLong"))
              nUsedShort = CInt(dtInputs.Rows(nInput).Item("UsedShort"))
              nRemovedLong = CInt(dtInputs.Rows(nInput).Item("RemovedLong"))
              nRemovedShort = CInt(dtInputs.Rows(nInput).Item("RemovedShort"))
              dDeltaFitnessLong = CDbl(dtInputs.Rows(nInput).Item("DeltaFitnessLong"))
              dDeltaFitnessShort = CDbl(dtInputs.Rows(nInput).Item("DeltaFitnessShort"))
              dFDStDevLong = CDbl(dtInputs.Rows(nInput).Item("StDevLong"))
              dFDstDevShort = CDbl(dtInputs.Rows(nInput).Item("StDevShort"))
              dDeltaPPTLong = CDbl(dtInputs.Rows(nInput).Item("DeltaPPTLong"))
              dDeltaPPTShort = CDbl(dtInputs.Rows(nInput).Item("DeltaPPTShort"))
              dStdevPPTLong = CDbl(dtInputs.Rows(nInput).Item("StdevPPTLong"))
              dStdevPPTShort = CDbl(dtInputs.Rows(nInput).Item("StdevPPTShort"))
              dDeltaHRLong = CDbl(dtInputs.Rows(nInput).Item("DeltaHRLong"))
              dDeltaHRShort = CDbl(dtInputs.Rows(nInput).Item("DeltaHRShort"))
              dStdevHRLong = CDbl(dtInputs.Rows(nInput).Item("StdevHRLong"))
              dStdevHRShort = CDbl(dtInputs.Rows(nInput).Item("StdevHRShort"))
              dDeltaECLong = CDbl(dtInputs.Rows(nInput).Item("DeltaECLong"))
              dDeltaECShort = CDbl(dtInputs.Rows(nInput).Item("DeltaECShort"))
              dStdevECLong = CDbl(dtInputs.Rows(nInput).Item("StdevECLong"))
              dStdevECShort = CDbl(dtInputs.Rows(nInput).Item("StdevECShort"))
              ' Normalised spread of fitness change, |StDev / DeltaFitness|. For example StDevLong
              ' 0.5 and DeltaFitnessLong -2 give 0.25. A zero delta stores 0 instead of an
              ' infinite or NaN ratio.
              If dDeltaFitnessLong <> 0.0 Then
                dDFNormLong = System.Math.Abs(dFDStDevLong / dDeltaFitnessLong)
              Else
                dDFNormLong = 0.0
              End If
              ' Same normalisation for the short side, with the same zero-delta rule.
              If dDeltaFitnessShort <> 0.0 Then
                dDFNormShort = System.Math.Abs(dFDstDevShort / dDeltaFitnessShort)
              Else
                dDFNormShort = 0.0
              End If
            End If
          Case OSUtility.enuAIType.eNeuralNet
            ' The NN Score block's inputs table (its 8 fields) holds no binning columns: its
            ' networks bin every input alike (the block's Preprocessing NumBins).
            If dtInputs.Columns.Contains("Method") Then
            ' Copies the per-input binning settings: method, sample and size counts, the min/max
            ' range, and custom boundary text.
            With tBinSettings
              .nBinningMethod = CType(dtInputs.Rows(nInput).Item("Method"), OSUtility.enuBinningMethod)
              .nNumBinsSamples = CInt(dtInputs.Rows(nInput).Item("BinsSamples"))
              .fMinBin = CSng(dtInputs.Rows(nInput).Item("Min"))
              .fMaxBin = CSng(dtInputs.Rows(nInput).Item("Max"))
              .nNumBinsSize = CInt(dtInputs.Rows(nInput).Item("BinsSize"))
              .sCustomBoundaries = CStr(dtInputs.Rows(nInput).Item("Custom"))
            End With
            End If
        End Select
        ' Reset for every row, because IsMeasurement writes its ByRef parts only when the name has
        ' a dot after its first character. A plain system name therefore leaves sClassName empty.
        sProgID = ""
        sClassName = ""
        ' System-type inputs get a live system object and parameters; every other type goes to the
        ' constructor without a system.
        If (nType = OSUtility.enuAIMeasurementType.enuSystem) Or _
           (nType = OSUtility.enuAIMeasurementType.enuSystem) Then
          ' Measurement is passed as both the compare text and the source, so the test matches.
          ' The call's real effect is the split at the last dot: "Sys.Net" gives sProgID "Sys" and
          ' sClassName "Net", while "Sys" leaves both empty.
          If IsMeasurement(sMeasurement, sMeasurement, sProgID, sClassName) Then
            ' Without a measurement suffix, the whole name is the gcolAllSystems key and the input
            ' reads the system's signals (index -1).
            If (sClassName = "") Then
              ' gcolAllSystems maps a system name to the ProgID used to create it; an empty entry
              ' leaves the input without a system object.
              sProgID = CStr(gcolAllSystems.Item(sMeasurement))
              If sProgID Is Nothing OrElse sProgID.Length = 0 Then
                oSystem = Nothing
              Else
                oSystem = CVotingEngineLib.CreateSystemObject(sProgID)
              End If
              nIndexSystemMeas = -1
            Else
              ' With a suffix, the part before the dot is looked up and the suffix chooses which
              ' of the system's measurements to read.
              sProgID = CStr(gcolAllSystems.Item(sProgID))
              If sProgID Is Nothing OrElse sProgID.Length = 0 Then
                oSystem = Nothing
              Else
                oSystem = CVotingEngineLib.CreateSystemObject(sProgID)
                ' Position of the named measurement inside the system; LoadSystem later passes it
                ' to CalculateSystemMeasurements.
                nIndexSystemMeas = oSystem.GetMeasurementIndex(sClassName)
              End If
            End If
            dvParams = New DataView(dtSystemParams)
            ' Limits the view to this input's parameter rows, e.g. "Number=3".
            dvParams.RowFilter = "Number=" & CStr(nNumber)
            If Not oSystem Is Nothing Then
              ' Parameters are matched to view rows by position, not by the Parameter column, so
              ' one input's rows must be stored in parameter order. Enum-type parameters, and any
              ' index beyond the stored rows, keep the value the new system object already has.
              For nParam = 0 To oSystem.NumParameters - 1
                If (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) And (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) Then
                  If nParam < dvParams.Count Then
                    oSystem.ParameterValue(nParam) = CSng(dvParams.Item(nParam).Item("Value"))
                  End If
                End If
              Next nParam
            End If
            ' The view is only needed for this row.
            dvParams.Dispose()
            ' System constructor: it carries the system object (possibly Nothing) and the
            ' measurement index instead of the measurement type.
            tInput = New TypeInput(nNumber, sMeasurement, sCondition, oSystem, nIndexSystemMeas, sUserSymbol, _
                                   nTimeframe, bDynamic, nTolerance, nSignal, bRequired, bFrequencyDomain, _
                                   sFrequencyDomain, nFrequencyDomain, bDisabledLong, bDisabledShort, _
                                   bPreserveGeneLong, bPreserveGeneShort, nIterationsLong, nIterationsShort, _
                                   nUsedLong, nUsedShort, nRemovedLong, nRemovedShort, dDeltaFitnessLong, _
                                   dDeltaFitnessShort, dDeltaPPTLong, dDeltaPPTShort, dDeltaHRLong, dDeltaHRShort, _
                                   dDeltaECLong, dDeltaECShort, dFDStDevLong, dFDstDevShort, dStdevPPTLong, _
                                   dStdevPPTShort, dStdevHRLong, dStdevHRShort, dStdevECLong, dStdevECShort, _
                                   dDFNormLong, dDFNormShort, tBinSettings)
          End If
        Else
          ' Constructor for non-system inputs; no system object or measurement index is given.
          tInput = New TypeInput(nNumber, sMeasurement, sCondition, sUserSymbol, _
                                 nTimeframe, bDynamic, nSignal, nType, bRequired, bFrequencyDomain, _
                                 sFrequencyDomain, nFrequencyDomain, bDisabledLong, bDisabledShort, _
                                 bPreserveGeneLong, bPreserveGeneShort, nIterationsLong, nIterationsShort, _
                                 nUsedLong, nUsedShort, nRemovedLong, nRemovedShort, dDeltaFitnessLong, _
                                 dDeltaFitnessShort, dDeltaPPTLong, dDeltaPPTShort, dDeltaHRLong, dDeltaHRShort, _
                                 dDeltaECLong, dDeltaECShort, dFDStDevLong, dFDstDevShort, dStdevPPTLong, _
                                 dStdevPPTShort, dStdevHRLong, dStdevHRShort, dStdevECLong, dStdevECShort, _
                                 dDFNormLong, dDFNormShort, tBinSettings)
        End If
        ' Keyed by the input number as text. A second row with the same Number makes Add throw, so
        ' the load stops with only the earlier rows in the collection.
        colInputs.Add(tInput, CStr(tInput.nNumber))
      Next nInput

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      ' A logged error leaves colInputs holding whatever was added before the failure.
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Saves one VBA function script per Boolean or Measurement input, plus one condition script per
  ''' non-blank condition in conditional learning, and the long and short target scripts when given.
  ''' It then compiles them if asked. Script names must match those CalculateInputForRecord and
  ''' VBATarget build later. Every file name that SaveScript reports is added to colScriptFiles for
  ''' the caller.
  ''' </summary>
  Public Function SaveInputScripts(ByVal dtInputs As DataTable, _
                                   ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, _
                                   ByVal sVBARootName As String, ByVal sBaseName As String, _
                                   ByVal sProject As String, ByVal nType As OSUtility.enuAIType, ByVal bStrategy As Boolean, _
                                   ByVal bCompile As Boolean, ByVal colScriptFiles As HashSet(Of String)) As Boolean
    Dim sNativeInfo As String = String.Empty
    Dim nInput As Integer
    Dim sMeasurement As String
    Dim sScriptFile As String
    Dim sVBAError As String

    Try

      ' Rows are handled in table order, and that order must match the collection order used at
      ' upload time, because both sides number scripts by position.
      For nInput = 0 To dtInputs.Rows.Count - 1
        sMeasurement = CStr(dtInputs.Rows(nInput).Item("Measurement"))
        ' 1-based script number: for base name "Foo", the first row's script is "Foo1".
        ' CalculateInputForRecord builds the same name from the input's 1-based collection
        ' position.
        sScriptFile = sBaseName & (nInput + 1)
        ' System and frequency inputs need no script: one is computed by its system object and the
        ' other returns a fixed value.
        Select Case CType(dtInputs.Rows(nInput).Item("Type"), OSUtility.enuAIMeasurementType)
          Case OSUtility.enuAIMeasurementType.enuBoolean
            ' The formula becomes the body of a Boolean function, e.g. "Close > Open" becomes
            ' "Return Close > Open".
            sScriptFile = CIDE.SaveScript(CType(IIf(nType = OSUtility.enuAIType.eNeuralNet AndAlso Not bStrategy, EldeLin.enumVBAScriptType.enuBoolFunc, EldeLin.enumVBAScriptType.enuBoolFunc), enumVBAScriptType), sProject, sScriptFile, "Return " & sMeasurement, True)
            colScriptFiles.Add(sScriptFile)
          Case OSUtility.enuAIMeasurementType.enuMeasurement
            ' Numeric formulas become a float function with the same "Return <formula>" body.
            sScriptFile = CIDE.SaveScript(CType(IIf(nType = OSUtility.enuAIType.eNeuralNet AndAlso Not bStrategy, EldeLin.enumVBAScriptType.enuFloatFunc, EldeLin.enumVBAScriptType.enuFloatFunc), enumVBAScriptType), sProject, sScriptFile, "Return " & sMeasurement, True)
            colScriptFiles.Add(sScriptFile)
          Case OSUtility.enuAIMeasurementType.enuSystem
            ' Nothing to do
          Case OSUtility.enuAIMeasurementType.enuFrequency
            ' Nothing to do
          Case OSUtility.enuAIMeasurementType.enuFrequency
            ' Nothing to do
        End Select

        'Save Input Condition
        If nType = OSUtility.enuAIType.eConditionalLearning Then
          ' Conditions are only saved for conditional learning, where UploadData reads them into
          ' the Boolean array.
          sMeasurement = CStr(dtInputs.Rows(nInput).Item("Condition"))
          ' A blank condition gets no script; UploadData treats it as True for every record
          ' instead.
          If sMeasurement <> "" Then
            ' The condition name drops the base name's last four characters and appends
            ' "Condition" plus the row number, so the base name must have at least four
            ' characters. For base "S1Meas", row 0 gives "S1Condition1", the same name
            ' CalculateInputForRecord builds.
            sScriptFile = sBaseName.Remove(sBaseName.Length - 4) & "Condition" & CStr(nInput + 1)
            sScriptFile = CIDE.SaveScript(enumVBAScriptType.enuBoolFunc, sProject, sScriptFile, "Return " & sMeasurement, True)
            colScriptFiles.Add(sScriptFile)
          End If
        End If
      Next nInput

      ' Target scripts are named root + "TargetLong" / "TargetShort", the names VBATarget rebuilds
      ' from its own path argument, so the two roots must agree.
      If Not sVBATargetLong Is Nothing Then
        If sVBATargetLong.Length > 0 Then
          sScriptFile = CIDE.SaveScript(enumVBAScriptType.enuFloatFunc, sProject, sVBARootName & "TargetLong", "Return " & sVBATargetLong, True)
          colScriptFiles.Add(sScriptFile)
        End If
      End If
      ' The short target is saved independently of the long one; a Nothing or empty formula skips
      ' it.
      If Not sVBATargetShort Is Nothing Then
        If sVBATargetShort.Length > 0 Then
          sScriptFile = CIDE.SaveScript(enumVBAScriptType.enuFloatFunc, sProject, sVBARootName & "TargetShort", "Return " & sVBATargetShort, True)
          colScriptFiles.Add(sScriptFile)
        End If
      End If

      ' Compile the scripts
      If bCompile Then CompileInputScripts(sProject, bStrategy)
      If sVBAError Is Nothing OrElse sVBAError.Length = 0 Then
        Return True
      Else
        Return False
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Compiles the project's input scripts. For strategies it retries after deleting the script
  ''' named in each compile error, so one faulty script does not block the rest. For other projects
  ''' it runs one compile of all user-defined globals. The result reflects only the error text left
  ''' by the last Compile call.
  ''' </summary>
  Public Function CompileInputScripts(ByVal sProject As String, ByVal bStrategy As Boolean) As Boolean
    ' *****************************************************************
    ' * This routine compiles the input scripts of the project.
    ' * Some error messages might be found in sVBAError
    ' *****************************************************************
    Dim sNativeInfo As String = String.Empty
    ' nCompile counts compile passes; bDeleted records whether the last failed pass removed a
    ' script.
    Dim nCompile As Integer, bDeleted As Boolean
    Dim bCompiles As Boolean
    Dim sVBAError As String

    Try

      ' Strategy projects compile the strategies set, which is where SaveInputScripts placed the
      ' input scripts.
      If bStrategy Then
        Do
          ' - Compile
          bCompiles = CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileStrategies, sProject, False, False, False, False, Nothing, sVBAError)

          ' - Remove offending file from the project, if an error was found
          If Not bCompiles Then
            ' Or is used rather than OrElse, so deletion is tried for both boolean and
            ' float scripts on every pass.
            bDeleted = CIDE.DeleteFailedScripts(CIDE.GetFailedFileVBAErrorMsg(sVBAError), enumVBAScriptType.enuBoolFunc, sProject) Or _
                       CIDE.DeleteFailedScripts(CIDE.GetFailedFileVBAErrorMsg(sVBAError), enumVBAScriptType.enuFloatFunc, sProject)
          End If

          ' The loop stops on a clean compile, when the error names no script that could be
          ' deleted (so an unchanged project is not recompiled), or after 10 passes.
          nCompile += 1
        Loop While Not bCompiles AndAlso bDeleted AndAlso nCompile < 10
      Else
        ' Other projects get a single pass with no deletion of failing scripts.
        bCompiles = CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileAllUserDefinedGlobal, sProject, False, False, False, False, Nothing, sVBAError)
      End If

      ' An empty or Nothing error text counts as success; any text means the last compile reported
      ' an error.
      If sVBAError Is Nothing OrElse sVBAError.Length = 0 Then
        Return True
      Else
        Return False
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Clears both tables and rewrites them from colInputs. It writes one input row per TypeInput and
  ''' one parameter row per parameter of each input's system object. The columns written depend on
  ''' nType, bDataFilters and, for neural nets, whether the table has binning columns. This mirrors
  ''' what InitInputs reads, so a load followed by a save round-trips the same fields.
  ''' </summary>
  Public Sub UpdateAIDataTables(ByVal colInputs As Collection, ByVal nType As OSUtility.enuAIType, ByVal bDataFilters As Boolean, _
                                ByRef dtInputs As DataTable, ByRef dtSystemParams As DataTable)
    ' *******************************************************************************************
    ' Updates all input and system parameter tables from the Inputs collection.
    ' *******************************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim tInput As TypeInput
    Dim nInput As Integer, nParam As Integer
    Dim dvInputs As DataView, drNewInput As DataRowView
    Dim dvSystemParams As DataView

    Try

      ' Clear removes every row, so after the call the tables hold only what the collection holds.
      dtSystemParams.Clear()
      dvSystemParams = New DataView(dtSystemParams)
      ' The sort only orders the view; rows are appended to the table in the order they are added.
      dvSystemParams.Sort = "Number ASC, Parameter ASC"

      dtInputs.Clear()
      dvInputs = New DataView(dtInputs)

      ' VB Collections are 1-based.
      For nInput = 1 To colInputs.Count
        tInput = CType(colInputs.Item(nInput), TypeInput)
        ' AddNew returns a pending row that joins the table when EndEdit is called after all its
        ' columns are set.
        drNewInput = dvInputs.AddNew()
        drNewInput.Item("Number") = tInput.nNumber
        drNewInput.Item("Measurement") = tInput.sFormula
        ' Conditional, genetic and neural-net columns are written only for their own AI type
        ' (binning only where the table holds it), matching the columns InitInputs reads back.
        If nType = OSUtility.enuAIType.eConditionalLearning Then
          drNewInput.Item("Condition") = tInput.sCondition
        End If
        drNewInput.Item("Symbol") = tInput.sSymbol
        drNewInput.Item("Timeframe") = tInput.nTimeframe
        drNewInput.Item("Dynamic") = tInput.bDynamic
        drNewInput.Item("Tolerance") = tInput.nTolerance
        drNewInput.Item("Signal") = tInput.nSignal
        drNewInput.Item("Type") = tInput.nType

        ' Genetic-algorithm columns exist only in the gene tables, and the frequency-domain and
        ' statistics columns only when not editing data filters.
        If nType = OSUtility.enuAIType.eGeneticAlgorithm Then
          drNewInput.Item("Req") = tInput.bRequired
          If Not bDataFilters Then
            drNewInput.Item("FrequencyDomain") = tInput.bFrequencyDomain
            drNewInput.Item("FDFormula") = tInput.sFrequencyDomain
            drNewInput.Item("FDParent") = tInput.nFrequencyDomain
            drNewInput.Item("DisabledLong") = tInput.bDisabledLong
            drNewInput.Item("DisabledShort") = tInput.bDisabledShort
            drNewInput.Item("PreserveGeneLong") = tInput.bPreserveLong
            drNewInput.Item("PreserveGeneShort") = tInput.bPreserveShort
            drNewInput.Item("IterationsLong") = tInput.nIterationsLong
            drNewInput.Item("IterationsShort") = tInput.nIterationsShort
            drNewInput.Item("UsedLong") = tInput.nUsedLong
            drNewInput.Item("UsedShort") = tInput.nUsedShort
            drNewInput.Item("RemovedLong") = tInput.nRemovedLong
            drNewInput.Item("RemovedShort") = tInput.nRemovedShort
            drNewInput.Item("DeltaFitnessLong") = tInput.dDeltaFitnessLong
            drNewInput.Item("DeltaFitnessShort") = tInput.dDeltaFitnessShort
            drNewInput.Item("StDevLong") = tInput.dDFStDevLong
            drNewInput.Item("StDevShort") = tInput.dDFStDevShort
            drNewInput.Item("DeltaPPTLong") = tInput.dDeltaPPTLong
            drNewInput.Item("DeltaPPTShort") = tInput.dDeltaPPTShort
            drNewInput.Item("StdevPPTLong") = tInput.dStDevPPTLong
            drNewInput.Item("StdevPPTShort") = tInput.dStDevPPTShort
            drNewInput.Item("DeltaHRLong") = tInput.dDeltaHRLong
            drNewInput.Item("DeltaHRShort") = tInput.dDeltaHRShort
            drNewInput.Item("StdevHRLong") = tInput.dStDevHRLong
            drNewInput.Item("StdevHRShort") = tInput.dStDevHRShort
            drNewInput.Item("DeltaECLong") = tInput.dDeltaECLong
            drNewInput.Item("DeltaECShort") = tInput.dDeltaECShort
            drNewInput.Item("StdevECLong") = tInput.dStDevECLong
            drNewInput.Item("StdevECShort") = tInput.dStDevECShort
          End If
        End If

        ' Binning columns are written only when the neural-net table has them, the same test
        ' InitInputs uses before reading them.
        If nType = OSUtility.enuAIType.eNeuralNet AndAlso dtInputs.Columns.Contains("Method") Then
          drNewInput.Item("Method") = tInput.tBinSettings.nBinningMethod
          drNewInput.Item("BinsSamples") = tInput.tBinSettings.nNumBinsSamples
          drNewInput.Item("Min") = tInput.tBinSettings.fMinBin
          drNewInput.Item("Max") = tInput.tBinSettings.fMaxBin
          drNewInput.Item("BinsSize") = tInput.tBinSettings.nNumBinsSize
          drNewInput.Item("Custom") = tInput.tBinSettings.sCustomBoundaries
        End If

        ' Commits the input row before any parameter rows are added through the other view.
        drNewInput.EndEdit()
        ' Only system-type inputs carry a system object, so only they get parameter rows.
        If Not tInput.oSystem Is Nothing Then
          ' Every parameter is written, enum types included, with its current value, which may
          ' have been loaded from the table by InitInputs.
          For nParam = 0 To CType(tInput.oSystem, CSystemBase).NumParameters - 1
            drNewInput = dvSystemParams.AddNew
            drNewInput.Item("Number") = tInput.nNumber
            ' Parameter holds the index, so rows for one input keep parameter order when sorted by
            ' Number and Parameter.
            drNewInput.Item("Parameter") = nParam
            drNewInput.Item("ParameterName") = CType(tInput.oSystem, CSystemBase).ParameterName(nParam)
            drNewInput.Item("Value") = CType(tInput.oSystem, CSystemBase).ParameterValue(nParam)
            drNewInput.EndEdit()
          Next nParam
        End If
      Next nInput

      ' Disposing the views does not affect the rows they added to the tables.
      dvInputs.Dispose()
      dvSystemParams.Dispose()

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the "Measurement" column of the first row whose Name matches sMeasurement, and sets
  ''' nIndex to that row. A match means sMeasurement equals the Name, or its text before the last
  ''' dot equals the Name: Name "RSI" matches "RSI.Value". With no match it returns Nothing and
  ''' leaves nIndex as it was.
  ''' </summary>
  Public Function FindMeasurementType(ByVal dtMeasurements As DataTable, ByVal sMeasurement As String, _
                                      ByRef nIndex As Integer) As String
    Dim sNativeInfo As String = String.Empty
    Dim nMeas As Integer
    Dim sMeasurementLeft As String, sMeasurementRight As String

    Try
      For nMeas = 0 To dtMeasurements.Rows.Count - 1
        ' Name is the compare text, and sMeasurement is the string that is split at its last dot.
        If IsMeasurement(CStr(dtMeasurements.Rows(nMeas).Item("Name")), sMeasurement, _
                         sMeasurementLeft, sMeasurementRight) Then
          nIndex = nMeas
          Return CStr(dtMeasurements.Rows(nMeas).Item("Measurement"))
        End If
      Next
      Return Nothing

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' InStrRev gives the 1-based position of the last dot, so subtracting one gives the count of
  ''' characters before it. For "Sys.Net": InStrRev is 4, nPos is 3, the left part is "Sys" and the
  ''' right part has 7 - 3 - 1 = 3 characters, "Net". The comparison is case-sensitive.
  ''' </summary>
  Public Function IsMeasurement(ByVal sCompare As String, ByVal sMeasurement As String, _
                                ByRef sMeasurementLeft As String, ByRef sMeasurementRight As String) As Boolean
    ' ***************************************************************
    ' This function returns True if the given measurement name is 
    ' a match with the source string, then breaks it into a left
    ' and right portion and returns them.
    ' ***************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim nPos As Integer

    Try
      nPos = InStrRev(sMeasurement, ".", , CompareMethod.Binary) - 1
      ' No dot gives nPos -1, and a dot in the first position gives 0; both fall to a whole-string
      ' comparison and leave the ByRef parts unchanged.
      If nPos > 0 Then
        sMeasurementLeft = Left(sMeasurement, nPos)
        sMeasurementRight = Right(sMeasurement, sMeasurement.Length - nPos - 1)
        ' Matches either the part before the dot or the whole string, so "Sys.Net" matches both
        ' "Sys" and "Sys.Net".
        Return (sMeasurementLeft = sCompare Or sMeasurement = sCompare)
      Else
        Return (sMeasurement = sCompare)
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Fills afData(input, record) for every input, and for conditional learning also abData(input,
  ''' record) from each input's condition. Records run from nStartRec to nStartRec + nNumRec - 1.
  ''' Each input is read from the data provider for its own symbol and timeframe, and its values are
  ''' aligned to the dates of oDP. Inputs whose provider cannot be found are logged and their row
  ''' stays zero.
  ''' </summary>
  Public Function UploadData(ByVal colInputs As Collection, ByVal sStrategy As String, _
                             ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                             ByVal sBaseName As String, ByRef afData(,) As Single, ByRef abData(,) As Boolean, _
                             ByVal nType As OSUtility.enuAIType, ByVal bDataFilters As Boolean, _
                             ByVal colTimeFrames As SortedList) As Boolean
    ' *******************************************************************************************
    ' Uploads data from all Async DPs and System objects
    ' *******************************************************************************************
    Const PROCEDURE_NAME As String = "UploadData"
    Dim sNativeInfo As String = String.Empty
    Dim nLastRec As Integer, nNumInputs As Integer, nInput As Integer, tInput As TypeInput
    Dim oSystemDP As EldeLin.CNSDPBase

    Try

      ' For example nStartRec 100 and nNumRec 50 give nLastRec 149.
      nLastRec = nStartRec + nNumRec - 1
      nNumInputs = colInputs.Count

      ' Arrays are sized by input count and last record, so index 0 of the input dimension and
      ' records before nStartRec are allocated but not filled. The Boolean array exists only for
      ' conditional learning.
      If nType = OSUtility.enuAIType.eConditionalLearning Then ReDim abData(nNumInputs, nLastRec)
      ReDim afData(nNumInputs, nLastRec)

      ' Inputs are numbered by 1-based collection position, the same number used in the script
      ' names.
      For nInput = 1 To nNumInputs
        tInput = DirectCast(colInputs(nInput), OSUtility.TypeInput)

        ' With data filters, only inputs marked Req are uploaded; the others keep their zero rows.
        If Not bDataFilters OrElse tInput.bRequired Then
          ' Resolves the provider for the input's own symbol and timeframe; Nothing means no
          ' provider was found or the timeframe shift ran off the list.
          oSystemDP = GetDPsSymbolAndTimeframe(oDP, tInput, colTimeFrames, nStartRec, nLastRec)
          If oSystemDP Is Nothing Then
            modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "Can't get a DP")
          Else
            ' Passes the base provider's dates, so the input's values are matched to oDP's records
            ' whatever timeframe they came from.
            UploadInputData(oSystemDP, sStrategy, oDP.ArrDate(), tInput, colTimeFrames, nStartRec, nLastRec, nInput, sBaseName, False, abData, afData)
          End If
        End If

        ' Lets the host process pending events between inputs, since each upload can run a script
        ' over the whole history.
        goProcess.DoEvents(True)
      Next nInput

      ' Conditions are read in a second pass, after all values are uploaded, and write only to
      ' abData.
      If nType = OSUtility.enuAIType.eConditionalLearning Then
        For nInput = 1 To nNumInputs
          tInput = DirectCast(colInputs(nInput), OSUtility.TypeInput)

          'Default is True in case the condition is blank
          If tInput.sCondition = "" Then
            ' Fills the whole range with True, so a blank condition never blocks its input.
            For nRec As Integer = nStartRec To nLastRec
              abData(nInput, nRec) = True
            Next nRec
          Else
            oSystemDP = GetDPsSymbolAndTimeframe(oDP, tInput, colTimeFrames, nStartRec, nLastRec)
            If oSystemDP Is Nothing Then
              modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "Can't get a DP")
            Else
              ' Same upload as for values, but with bCondition set, so the condition script is run
              ' and the Boolean array is filled.
              UploadInputData(oSystemDP, sStrategy, oDP.ArrDate(), tInput, colTimeFrames, nStartRec, nLastRec, nInput, sBaseName, True, abData, afData)
            End If
          End If
        Next nInput
      End If

      ' Returns True even when inputs were logged as bad; their rows simply stay unfilled.
      Return True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Builds long and short expressions of the form "Gene1 = -1 AND Gene3 = -1" listing the disabled
  ''' genes. Genes are numbered per side: on the long side the inputs whose signal is not Short, on
  ''' the short side those whose signal is not Long, each counted from 1 in collection order. For
  ''' inputs A (None), B (Short) and C (Long), the long genes are A = Gene1 and C = Gene2, and the
  ''' short genes are A = Gene1 and B = Gene2. Disabling C on the long side gives "Gene2 = -1".
  ''' </summary>
  Public Sub DisabledGenesStatement(ByVal colGenes As Collection, ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm, _
                                    ByVal dDate As Date, ByRef sDisabledLong As String, ByRef sDisabledShort As String)
    ' *******************************************************************************************
    ' Build Disabled Genes statement (If Gene(x) = -1 And If Gene(y) = -1 And...) from the
    ' Disabled checkbox in Trading Variables grid
    ' *******************************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim tInput As TypeInput
    Dim nGene As Integer, nBuyGene As Integer, nSellGene As Integer
    Dim anDisabledLongInputs() As Integer, anDisabledShortInputs() As Integer

    Try
      ' Both outputs start empty, so a call with no disabled genes returns empty strings.
      sDisabledLong = ""
      sDisabledShort = ""

      ' A dynamic GA keeps its disabled inputs by date and reports them as 1-based input
      ' positions.
      If oGA.Dynamic Then
        Call oGA.DisabledGenes(dDate, True, anDisabledLongInputs)
        Call oGA.DisabledGenes(dDate, False, anDisabledShortInputs)
      End If

      ' Loops by 0-based position, while the disabled lists and the Collection use 1-based
      ' positions, hence the +1.
      For nGene = 0 To colGenes.Count - 1
        tInput = DirectCast(colGenes(nGene + 1), OSUtility.TypeInput)

        If tInput.nSignal <> OSUtility.enuAISignalType.enuShort Then

          ' If the GA returned no list for this date, the Disabled flags stored on the inputs are
          ' used instead.
          If oGA.Dynamic AndAlso Not anDisabledLongInputs Is Nothing Then
            If anDisabledLongInputs.Contains(nGene + 1) Then
              sDisabledLong = sDisabledLong & "Gene" & CStr(nBuyGene + 1) & " = -1 AND "
            End If
            ' Incremented whether or not the gene is disabled, so gene numbers stay tied to
            ' positions on this side.
            nBuyGene += 1
          Else
            If tInput.bDisabledLong Then
              sDisabledLong = sDisabledLong & "Gene" & CStr(nBuyGene + 1) & " = -1 AND "
            End If
            nBuyGene += 1
          End If

        End If
        ' Not an Else: an input with signal None counts as a gene on both sides.
        If tInput.nSignal <> OSUtility.enuAISignalType.enuLong Then

          If oGA.Dynamic AndAlso Not anDisabledShortInputs Is Nothing Then
            If anDisabledShortInputs.Contains(nGene + 1) Then
              sDisabledShort = sDisabledShort & "Gene" & CStr(nSellGene + 1) & " = -1 AND "
            End If
            nSellGene += 1
          Else
            If tInput.bDisabledShort Then
              sDisabledShort = sDisabledShort & "Gene" & CStr(nSellGene + 1) & " = -1 AND "
            End If
            nSellGene += 1
          End If

        End If

      Next nGene

      ' Drops the trailing " AND " (5 characters) left by the last term.
      If sDisabledLong.EndsWith(" AND ") Then sDisabledLong = sDisabledLong.Substring(0, sDisabledLong.Length - 5)
      If sDisabledShort.EndsWith(" AND ") Then sDisabledShort = sDisabledShort.Substring(0, sDisabledShort.Length - 5)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Writes one input's values into row nInput of afData, or of abData when bCondition is set, for
  ''' records nStartRec to nEndRec. Without a dynamic higher timeframe, the script or system runs
  ''' once over the whole provider and each base record is mapped to a provider record by date. With
  ''' one, an aligned provider is built for every base record and a single value is computed from
  ''' it. It returns False when no data could be produced or the timeframe shift leaves the list of
  ''' timeframes.
  ''' </summary>
  Private Function UploadInputData(ByVal oDP As EldeLin.CNSDPBase, ByVal sStrategy As String, ByVal adBaseDates() As Date, _
                                   ByVal tInput As TypeInput, ByVal colTimeFrames As SortedList, ByVal nStartRec As Integer, _
                                   ByVal nEndRec As Integer, ByVal nInput As Integer, ByVal sBaseName As String, _
                                   ByVal bCondition As Boolean, ByRef abData(,) As Boolean, ByRef afData(,) As Single) As Boolean
    ' ***********************************************************
    ' Uploads Input data.
    ' ***********************************************************
    Const PROCEDURE_NAME As String = "UploadInputData"
    Dim nRec As Integer, nAlignedRec As Integer, dRecDate As Date
    Dim fInputVal As Single, oAlignedDP As CDP
    ' Only a positive timeframe shift flagged Dynamic is computed record by record; negative
    ' shifts and static positive shifts use one array.
    Dim bConditionDynamicTF As Boolean = (tInput.nTimeframe > 0 AndAlso tInput.bDynamic) 'For Conditions or normal UserStand as an input
    Dim bValues As Boolean
    Dim i As Integer
    Dim bConditionValue As Boolean
    Dim abValues() As Boolean, afValues() As Single

    ' In array mode the whole provider is computed once; the date argument is unused there.
    If Not bConditionDynamicTF Then
      oAlignedDP = DirectCast(oDP, CDP)
      'Read Custom indicator from VBAIndicators1.XXXX for symbol/timeframe shifted Inputs
      CalculateInputForRecord(oDP, sStrategy, nEndRec, #1/1/1970#, nInput, sBaseName, tInput, True, bCondition, bConditionValue, abValues, afValues)
      ' An empty array means the script or system failed or the input is a frequency input, which
      ' fills no array; the input is logged and its row left untouched.
      If (bCondition AndAlso (abValues Is Nothing OrElse abValues.Length = 0)) OrElse _
         (Not bCondition AndAlso (afValues Is Nothing OrElse afValues.Length = 0)) Then
        modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "No higher timeframe data found")
        Return False
      ElseIf Not bCondition Then
        ' Scans for any non-zero value; an all-zero array is only logged, and its values are still
        ' copied below.
        bValues = False
        For i = 0 To afValues.Length - 1
          If afValues(i) <> 0.0 Then
            bValues = True
            Exit For
          End If
        Next i
        If Not bValues Then modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "All values are zero")
      End If
    End If

    For nRec = nStartRec To nEndRec
      ' With a negative shift, each base record takes the date of the next base record; the step
      ' back further down then takes the provider record just before that date. The last record
      ' has no next date and uses the provider's last record.
      If tInput.nTimeframe < 0 AndAlso nRec < nEndRec Then
        dRecDate = adBaseDates(nRec + 1)
      Else
        dRecDate = adBaseDates(nRec)
      End If
      If bConditionDynamicTF Then
        'Read Custom indicator from VBAIndicators1.XXXX for dynamic symbol/timeframe shifted Inputs
        Dim cp As CPeriod = New CPeriod(oDP.Periodicity, oDP.Compression)
        ' colTimeFrames is sorted by period, so the shift is applied as a position offset: the
        ' current period at index 2 with timeframe +1 picks index 3. An index outside the list
        ' ends the upload with False and leaves the remaining records untouched.
        Dim nIndex As Integer = colTimeFrames.IndexOfKey(cp) + tInput.nTimeframe
        If nIndex < 0 Or nIndex >= colTimeFrames.Count Then Return False
        Dim cpNew As CPeriod = DirectCast(colTimeFrames.GetByIndex(nIndex), OSUtility.CPeriod)
        ' Offset for this record's date in the new period, passed to CreateAlignedDP to build a
        ' provider in that period lined up with the date.
        Dim nOffset As Integer = OSUtility.CStrategyBlockUtils.CalcDPOffset(CType(oDP, CDP), dRecDate, cpNew, True)
        If CStrategyMain.CreateAlignedDP(CType(oDP, CDP), nOffset, cpNew, True, False, oAlignedDP) Then
          'The method returns the value and we store it in the afData etc..
          fInputVal = CalculateInputForRecord(oAlignedDP, sStrategy, nEndRec, dRecDate, nInput, sBaseName, tInput, False, bCondition, bConditionValue, Nothing, Nothing)
          ' Records whose aligned provider cannot be built keep their previous array value.
          If bCondition Then
            abData(nInput, nRec) = bConditionValue
          Else
            afData(nInput, nRec) = fInputVal
          End If
        End If
      Else
        ' Maps the base record's date to a record of the input's provider.
        nAlignedRec = oDP.FindRecordByDate(dRecDate)
        If tInput.nTimeframe < 0 Then
          If nRec = nEndRec Then
            nAlignedRec = oDP.NumRec - 1
          Else
            ' A negative shift reads the provider record before the one found for the next base
            ' bar's date.
            nAlignedRec -= 1
          End If
        ElseIf tInput.nTimeframe > 0 AndAlso Not tInput.bDynamic Then
          ' A static positive shift also reads the record before the one found for the date.
          nAlignedRec -= 1
        End If

        If bCondition Then
          ' A date that is not found (giving -1 or below after the step back) or a record past the
          ' array becomes False for conditions.
          If nAlignedRec < 0 Or nAlignedRec > abValues.Length - 1 Then
            abData(nInput, nRec) = False
          Else
            abData(nInput, nRec) = abValues(nAlignedRec)
          End If
        Else
          If nAlignedRec < 0 Or nAlignedRec > afValues.Length - 1 Then
            ' Values with no aligned record are marked with Single.MinValue rather than zero, so
            ' they can be told apart from real zeros.
            afData(nInput, nRec) = Single.MinValue
          Else
            afData(nInput, nRec) = afValues(nAlignedRec)
          End If
        End If
      End If
    Next nRec

    Return True

  End Function

  ''' <summary>
  ''' Runs one input over oDP and either returns the whole array through abCondition or afData
  ''' (bReturnArray), or returns the single value at dDate. Booleans and conditions come from the
  ''' Boolean VBA function, measurements from the float function, and systems from LoadSystem;
  ''' frequency inputs return -1. In single-value mode, Booleans map to 1 or 0, and a date that is
  ''' missing or past nEndRec gives Single.MinValue. Array mode returns Single.MinValue, so the
  ''' caller must use the arrays.
  ''' </summary>
  Private Function CalculateInputForRecord(ByVal oDP As EldeLin.CNSDPBase, ByVal sStrategy As String, ByVal nEndRec As Integer, ByVal dDate As Date, _
                                           ByVal nInput As Integer, ByVal sBaseName As String, ByVal tInput As TypeInput, ByVal bReturnArray As Boolean, _
                                           ByVal bCondition As Boolean, _
                                           ByRef bConditionValue As Boolean, ByRef abCondition() As Boolean, ByRef afData() As Single) As Single
    ' ***************************************************************************
    ' This will return the Input value for a specific Record, of any Input type
    ' ***************************************************************************
    Const PROCEDURE_NAME As String = "CalculateInputForRecord"
    Dim nAlignedRec As Integer, abUserData() As Boolean, bRes As Boolean
    ' A fresh indicator library for each call; the VBA functions and systems compute their
    ' indicators through it.
    Dim oIndicators As New OSIndi.CIndicatorLib
    Dim oVBABool As OSVBA.CVBAFuncBool
    Dim oVBAFloat As OSVBA.CVBAFuncFloat
    Dim i As Integer

    ' A condition is always Boolean, whatever type the input itself has.
    If tInput.nType = OSUtility.enuAIMeasurementType.enuBoolean Or bCondition Then

      ' Preloaded user data on the input replaces running a script.
      If Not tInput.abUserData Is Nothing Then
        abUserData = tInput.abUserData
        bRes = True
      Else
        If bCondition Then
          ' Same naming as SaveInputScripts: the base name without its last four characters, plus
          ' "Condition" and the 1-based input number.
          oVBABool = New OSVBA.CVBAFuncBool(sBaseName.Remove(sBaseName.Length - 4) & "Condition" & CStr(nInput))
        Else
          ' Value scripts are named base name plus the 1-based input number, e.g. "Foo2" for the
          ' second input.
          oVBABool = New OSVBA.CVBAFuncBool(sBaseName & CStr(nInput))
        End If
        ' Evaluated over every record of the provider, so the result can be indexed by provider
        ' record.
        bRes = oVBABool.GetBooleanData(oDP, 0, oDP.NumRec - 1, DirectCast(oIndicators, EldeLin.CIndicatorLibBase), Nothing, Nothing, abUserData)
        oVBABool.Dispose()
      End If

      If bRes Then
        If bReturnArray Then
          If bCondition Then
            abCondition = abUserData
          Else
            ' A new array starts at zero, so only True records need writing: True becomes 1 and
            ' False stays 0.
            ReDim afData(oDP.NumRec - 1)
            For i = 0 To oDP.NumRec - 1
              If abUserData(i) Then afData(i) = 1 'True = 1, False = 0
            Next i
          End If
          Return Single.MinValue
        Else
          nAlignedRec = oDP.FindRecordByDate(dDate)
          ' FindRecordByDate gives -1 for a missing date; records after nEndRec are treated the
          ' same.
          If nAlignedRec = -1 Or nAlignedRec > nEndRec Then
            If bCondition Then bConditionValue = False
            Return Single.MinValue
          Else
            If bCondition Then bConditionValue = abUserData(nAlignedRec)
            Return CSng(IIf(abUserData(nAlignedRec), 1, 0)) 'True = 1, False = 0
          End If
        End If
      Else
        modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "VBA bool call failed")
      End If

    ElseIf tInput.nType = OSUtility.enuAIMeasurementType.enuMeasurement Then
      ' Float scripts use the same name as Boolean ones, base name plus input number.
      oVBAFloat = New OSVBA.CVBAFuncFloat(sBaseName & CStr(nInput))
      ' Fills the caller's afData directly, so array mode needs no copy.
      bRes = oVBAFloat.GetFloatData(oDP, DirectCast(oIndicators, EldeLin.CIndicatorLibBase), afData)
      oVBAFloat.Dispose()
      If bRes Then
        If bReturnArray Then
          Return Single.MinValue
        Else
          nAlignedRec = oDP.FindRecordByDate(dDate)
          If nAlignedRec < 0 Or nAlignedRec > nEndRec Then
            Return Single.MinValue
          Else
            Return afData(nAlignedRec)
          End If
        End If
      Else
        modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "VBA float call failed")
      End If

    ElseIf tInput.nType = OSUtility.enuAIMeasurementType.enuSystem Or tInput.nType = OSUtility.enuAIMeasurementType.enuSystem Then
      ' Runs the system over all records with the input's measurement index and tolerance; afData
      ' comes back as held signal codes or measurement values.
      bRes = LoadSystem(CType(tInput.oSystem, CSystemBase), oDP, 0, oDP.NumRec, tInput.nIndexSystemMeas, tInput.nTolerance, oIndicators, afData)
      If bRes Then
        If bReturnArray Then
          Return Single.MinValue
        Else
          nAlignedRec = oDP.FindRecordByDate(dDate)
          If nAlignedRec < 0 Or nAlignedRec > nEndRec Then
            Return Single.MinValue
          Else
            Return afData(nAlignedRec)
          End If
        End If
      Else
        modMiningUtils.LogBadInput(tInput.sFormula, tInput.sSymbol, oDP, sStrategy, PROCEDURE_NAME, "SystemMeasurement call failed")
      End If

    ElseIf tInput.nType = OSUtility.enuAIMeasurementType.enuFrequency Or tInput.nType = OSUtility.enuAIMeasurementType.enuFrequency Then
      Return -1 'Backward count for Conditional Learning or GA Timer element

    End If

    ' Reached after a failed script or system call: the failure has been logged and the arrays are
    ' left as the call left them.
    Return Single.MinValue

  End Function

  ''' <summary>
  ''' Returns oDP itself when the input has no symbol and no timeframe shift. Otherwise it fetches a
  ''' provider for the input's symbol (defaulting to oDP's) in the shifted period. A dynamic
  ''' positive shift keeps oDP's own period here, because UploadInputData aligns those per record.
  ''' </summary>
  Private Function GetDPsSymbolAndTimeframe(ByVal oDP As EldeLin.CNSDPBase, ByVal tInput As TypeInput, _
                                            ByVal colTimeFrames As SortedList, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As EldeLin.CNSDPBase
    ' ***********************************************************************************************
    ' This will return the DP corresponding to the given Symbol/Timeframe found in the stToken
    ' field of the IO tables, or nothing if the DP cannot be found. This DP is used for creating
    ' the Signals array, and also for getting the Measurement array if we need to.
    ' ***********************************************************************************************
    Dim sSymbol As String, cpCurrent As OSUtility.CPeriod, nIndex As Integer, sp As Short, cpNew As OSUtility.CPeriod
    Dim nPeriodicity As EldeLin.enuPeriodicity

    If tInput.sSymbol <> "" OrElse tInput.nTimeframe <> 0 Then
      sSymbol = CStr(IIf(tInput.sSymbol.Length > 0, tInput.sSymbol, oDP.Symbol))

      ' A non-zero shift that is negative, or positive but not dynamic, moves along the sorted
      ' timeframe list. With the current period at index 1 and timeframe -1, the period at index 0
      ' is used.
      If tInput.nTimeframe <> 0 And (tInput.nTimeframe <= 0 OrElse (Not tInput.bDynamic)) Then
        cpCurrent = New CPeriod(oDP.Periodicity, oDP.Compression)
        nIndex = colTimeFrames.IndexOfKey(cpCurrent) + tInput.nTimeframe
        ' A shift past either end of the list returns Nothing, which UploadData logs as "Can't get
        ' a DP".
        If nIndex < 0 Or nIndex >= colTimeFrames.Count Then Return Nothing
        cpNew = DirectCast(colTimeFrames.GetByIndex(nIndex), OSUtility.CPeriod)
        nPeriodicity = cpNew.Periodicity
        sp = cpNew.Compression
      Else
        nPeriodicity = oDP.Periodicity
        sp = oDP.Compression
      End If

      ' Fetched by symbol, periodicity and compression, with the other lookup fields unset.
      oDP = oDP.GetDPExEx(sSymbol, vbNullString, vbNullString, EldeLin.enuSymbolType.enuSymbolTypeNotSet, nPeriodicity, sp, True)

    End If

    Return oDP

  End Function

  ''' <summary>
  ''' Runs the system over records nStartRec to nStartRec + nNumRec - 1 and writes per-record values
  ''' into afData. Each record gets a signal code 1 or 2 (anything else becomes 0), or, when
  ''' nSystemMeas is not -1, the system measurement. With a positive tolerance, each signal's value
  ''' is held for up to nTolerance following bars until the next signal, and records outside any
  ''' hold are 0.
  ''' </summary>
  Private Function LoadSystem(ByVal oSystem As EldeLin.CSystemBase, ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nSystemMeas As Integer, ByVal nTolerance As Integer, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afData() As Single) As Boolean
    ' **************************************************************************
    ' This is a routine for loading Data from a System.
    ' **************************************************************************
    Dim oMasterSignal As EldeLin.CSignalsExBase = New OSUtility.CSignals
    Dim nRecord As Integer
    Dim anSig() As Integer, avVoteValue As System.Array
    Dim afSystemMeasurement() As Single, nRec As Integer

    ' Sized before the early exit, so even a False result hands the caller a zero-filled array of
    ' nStartRec + nNumRec entries.
    ReDim afData(nStartRec + nNumRec - 1)

    ' No system object or an empty provider gives False and no signals.
    If oSystem Is Nothing OrElse oDP.NumRec = 0 Then Return False

    ReDim anSig(nStartRec + nNumRec - 1)

    ' Signals are collected into a fresh CSignals object, created for this call.
    oSystem.CreateSignals(nStartRec, nStartRec + nNumRec - 1, oDP, DirectCast(oMasterSignal, EldeLin.CSignalsBase), oIndicators)
    With oMasterSignal
      ' Turns the sparse list of signals and their record numbers into a dense array with one
      ' entry per record up to the range end.
      avVoteValue = modSignals.ConvertSignalsToArray(.ArrSignals, .ArrRecordNumbers, .NumberOfSignals, nStartRec + nNumRec)
    End With

    For nRecord = nStartRec To nStartRec + nNumRec - 1
      ' Only codes 1 and 2 are kept; any other value becomes 0.
      If CInt(avVoteValue.GetValue(nRecord)) = 1 Then
        anSig(nRecord) = 1
      ElseIf CInt(avVoteValue.GetValue(nRecord)) = 2 Then
        anSig(nRecord) = 2
      Else
        anSig(nRecord) = 0
      End If
    Next nRecord

    ' A measurement index of -1 means the signal codes themselves are the data.
    If nSystemMeas <> -1 Then
      ' The measurement is computed from the signals just created, so it must come after
      ' CreateSignals.
      oSystem.CalculateSystemMeasurements(nStartRec, nStartRec + nNumRec - 1, oDP, DirectCast(oMasterSignal, EldeLin.CSignalsBase), oIndicators, nSystemMeas, afSystemMeasurement)
      If Not afSystemMeasurement Is Nothing Then
        For nRecord = nStartRec To nStartRec + nNumRec - 1
          afData(nRecord) = CSng(afSystemMeasurement.GetValue(nRecord))
        Next nRecord
      End If
    End If

    ' Separate buffer so holding a signal forward does not read values this loop has already
    ' overwritten.
    Dim afTempSignals(nStartRec + nNumRec - 1) As Single
    For nRecord = nStartRec To nStartRec + nNumRec - 1
      If nTolerance > 0 Then
        If (anSig(nRecord) = 1 Or anSig(nRecord) = 2) Then
          ' Holds the signal's value from its own record up to nTolerance bars later, clipped to
          ' the range. With tolerance 2, a signal at record 5 and none at 6 or 7 gives the same
          ' value on records 5, 6 and 7.
          For nRec = nRecord To Math.Min(nRecord + nTolerance, nStartRec + nNumRec - 1)
            ' A new signal inside the hold ends it; the new signal starts its own hold when the
            ' outer loop reaches it.
            If nRec > nRecord And (anSig(nRec) = 1 Or anSig(nRec) = 2) Then Exit For
            If nSystemMeas <> -1 Then
              afTempSignals(nRec) = afData(nRecord)
            Else
              afTempSignals(nRec) = anSig(nRecord)
            End If
          Next nRec
        End If
      ElseIf nSystemMeas <> -1 Then
        afTempSignals(nRecord) = afData(nRecord)
      Else
        afTempSignals(nRecord) = anSig(nRecord)
      End If
    Next nRecord

    ' Copies the result back over the raw values for the whole range.
    For nRecord = nStartRec To nStartRec + nNumRec - 1
      afData(nRecord) = afTempSignals(nRecord)
    Next nRecord

    Return True

  End Function

  ''' <summary>
  ''' Picks the backtest window and returns its length in bars (0 if warmup is not yet covered). It
  ''' sets nStartBT and nNumBT as a side effect. The window ends at the record for the chosen end
  ''' date and reaches back nLenBT bars, but never starts before nWarmup. For example, last record
  ''' 500, length 200 and warmup 50 give start 300 and count 200. Last record 120 gives start 50 and
  ''' count 70. Last record 40 gives count 0.
  ''' </summary>
  Public Function GetTrainingPeriod(ByVal dLastDate As Date, ByVal nBarsPriorTo As Integer, ByVal bUseBacktest As Boolean, _
                                    ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                    ByVal tSettings As EldeLin.TypeAnalyzeSettings, ByVal nWarmup As Integer, _
                                    ByRef nStartBT As Integer, ByRef nNumBT As Integer) As Integer
    ' *****************************************************
    ' Returns the actual NumBT of backtests to run
    ' *****************************************************
    Dim sNativeInfo As String = String.Empty
    Dim dNewDate As Date, nLenBT As Integer, nLastMatchingRec As Integer, nFirstMatchingRec As Integer

    Try

      ' A floating backtest takes its end date and length straight from the settings.
      If tSettings.bFloatingBacktest Then
        dNewDate = tSettings.dBTEndDate
        nLenBT = tSettings.nLenBT
      Else
        dNewDate = tSettings.dBTFixedEndDate
        ' A fixed backtest measures its length in records between its start and end dates; a date
        ' that is not found (-1) is clamped to record 0.
        nFirstMatchingRec = System.Math.Max(oDP.FindRecordByDate(tSettings.dBTFixedStartDate), 0)
        nLenBT = System.Math.Max(oDP.FindRecordByDate(tSettings.dBTFixedEndDate), 0) - nFirstMatchingRec
      End If

      'if not using a Backtest defined in the Settings then overide with the given values.
      If Not bUseBacktest Then
        ' Without the settings' backtest, the caller's last date and bar count are used instead.
        dNewDate = dLastDate
        nLenBT = nBarsPriorTo
      End If

      'Should never be negative
      nLastMatchingRec = oDP.FindRecordByDate(dNewDate)

      'is there enough history ?
      If nLastMatchingRec > nLenBT + nWarmup Then
        ' Enough history: the window ends at the matched record and keeps the full length.
        nStartBT = nLastMatchingRec - nLenBT
        nNumBT = nLenBT
      Else
        ' Not enough history: the window starts right after warmup and is shortened to what
        ' remains.
        nStartBT = nWarmup
        nNumBT = nLastMatchingRec - nWarmup
      End If

      'if < 0 then have not reached warmup yet
      If nNumBT < 1 Then nNumBT = 0

      Return nNumBT

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Renumbers the ID field of a DAO table in ascending ID order, starting from the section's base.
  ''' The base is 0 when bStartFromZero is set, otherwise 1 more. For section 3 with 100 records per
  ''' section, only IDs above 200 are selected and they are renumbered from 201. The loop stops
  ''' right after writing an ID greater than 300.
  ''' </summary>
  Public Sub ReorderTable(ByVal sTable As String, ByVal nSection As Integer, ByVal nNumRecords As Integer, ByVal sPath As String, ByVal bStartFromZero As Boolean)
    ' ***************************************************************
    ' This sub reorders the given table.
    ' If nSection = 0, then reorder all records, ignoring nNumRecords
    ' If nSection = #, then nNumRecords indicates the section size
    ' ***************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sSQL As String, rsT As DAO.Recordset, nNewID As Integer
    Dim oDatabase As DAO.Database
    Dim bSameCount As Boolean

    Try

      ' Opens the database afresh on each call and closes it at the end.
      oDatabase = goDBEngine().OpenDatabase(sPath)

      sSQL = "SELECT * FROM [" & sTable & "]"
      If nSection > 0 Then
        ' Base ID of the section: the IDs before it belong to earlier sections and are left alone.
        nNewID = (nSection - 1) * nNumRecords
        sSQL &= " WHERE ID > " & nNewID
      End If
      sSQL &= " ORDER BY [ID] ASC"
      ' A dynaset recordset, so its rows can be edited in place.
      rsT = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
      If Not bStartFromZero Then
        nNewID += 1
        ' For a whole-table pass, a table whose record count equals its last ID is taken as
        ' already numbered 1..N and is skipped.
        If nNumRecords = 0 Then
          If Not rsT.EOF Then
            ' DAO's RecordCount covers only rows visited so far, so MoveLast is needed before it
            ' gives the full count.
            rsT.MoveLast()
            bSameCount = (rsT.RecordCount = CInt(rsT.Fields("ID").Value))
            rsT.MoveFirst()
          End If
        End If
      End If

      If Not bSameCount Then
        While Not rsT.EOF
          If Not rsT.NoMatch Then
            rsT.Edit()
            ' IDs are written in the recordset's ascending order, so relative order is kept while
            ' gaps are closed.
            rsT.Fields("ID").Value = nNewID
            rsT.Update(DAO.UpdateTypeEnum.dbUpdateRegular, False)
            If nSection > 0 Then
              ' Only a section pass stops early; a whole-table pass continues to the end.
              If nNewID > nSection * nNumRecords Then Exit While
            End If
            nNewID += 1
          End If
          rsT.MoveNext()
        End While
      End If

      rsT.Close()
      oDatabase.Close()
      oDatabase = Nothing

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the measurement type of each input on one side, in collection order. The long side
  ''' counts inputs whose signal is not Short, and the short side those whose signal is not Long:
  ''' the same rule DisabledGenesStatement uses, so array positions match gene numbers. If no input
  ''' qualifies, it returns Nothing.
  ''' </summary>
  Public Function GetInputTypes(ByVal colInputs As Collection, ByVal bLong As Boolean) As Integer()
    ' *****************************************************
    ' Builds a sorted array of all Input types
    ' *****************************************************
    Dim sNativeInfo As String = String.Empty
    Dim nInput As Integer, nNum As Integer, tInput As TypeInput

    Try

      Dim anInputTypes() As Integer = Nothing
      For nInput = 1 To colInputs.Count
        tInput = DirectCast(colInputs(nInput), OSUtility.TypeInput)
        If CBool(IIf(bLong, Not tInput.nSignal = OSUtility.enuAISignalType.enuShort, Not tInput.nSignal = OSUtility.enuAISignalType.enuLong)) Then
          ' Grows the array by one element per matching input.
          ReDim Preserve anInputTypes(nNum)
          anInputTypes(nNum) = CInt(tInput.nType)
          nNum += 1
        End If
      Next nInput

      Return anInputTypes

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' True when nRec appears in the voted records and its signal equals the long or short signal
  ''' value chosen by bLong. anVotedRec and anVotedSig are parallel arrays, and anVotedRec must be
  ''' sorted ascending for BinarySearch to find records. A Nothing record array gives False.
  ''' </summary>
  Public Function IsVotedRec(ByVal nRec As Integer, ByVal anVotedSig As System.Array, ByVal anVotedRec As System.Array, _
                             ByVal bLong As Boolean) As Boolean
    Dim sNativeInfo As String = String.Empty
    Dim nIndex As Integer

    Try

      If anVotedRec Is Nothing Then Return False

      ' BinarySearch returns a negative number when the record is absent.
      nIndex = Array.BinarySearch(anVotedRec, nRec)

      If nIndex >= 0 Then
        Return CInt(anVotedSig.GetValue(nIndex)) = CInt(IIf(bLong, EldeLin.enuSignals.enuSignalsLong, EldeLin.enuSignals.enuSignalsShort))
      Else
        Return False
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Appends nRec with the long or short signal value to the parallel arrays and advances the count
  ''' nSig. Each call copies both arrays to grow them by one. Records must be added in ascending
  ''' order if the arrays are later searched with BinarySearch, as IsVotedRec does.
  ''' </summary>
  Public Sub AddSignal(ByVal nRec As Integer, ByVal bLong As Boolean, _
                       ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nSig As Integer)

    Dim sNativeInfo As String = String.Empty

    Try

      ReDim Preserve anRec(nSig)
      ReDim Preserve anSig(nSig)
      anRec(nSig) = nRec
      anSig(nSig) = CInt(If(bLong, EldeLin.enuSignals.enuSignalsLong, EldeLin.enuSignals.enuSignalsShort))
      nSig += 1

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Appends nRec with its voted signal only when nRec is in the sorted voted-record list. A
  ''' missing record adds nothing and leaves nSig unchanged.
  ''' </summary>
  Public Sub AddSignalFromOrder(ByVal anVotedRec() As Integer, ByVal anVotedSig() As Integer, ByVal nRec As Integer, ByVal nExecution As Integer, _
                                ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nSig As Integer)

    Dim sNativeInfo As String = String.Empty
    Dim nVotedRec As Integer

    Try

      'Pro Forma:  Replicate the behaviour of looking for the record in the VotedSignals table
      'because if the same record is generated with another execution (different price or qty
      'the record might not be found despite generating the same signal again!
      nVotedRec = Array.BinarySearch(anVotedRec, nRec)
      If nVotedRec >= 0 Then
        ReDim Preserve anRec(nSig)
        ReDim Preserve anSig(nSig)
        anRec(nSig) = nRec
        ' The signal is copied from the voted list at the position where the record was found.
        anSig(nSig) = anVotedSig(nVotedRec)
        nSig += 1
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Keeps an order when the value at its entry record meets the cutoff for its side. The value is
  ''' the model prediction when bTargetCutoff is set, otherwise the integer score. For example, a
  ''' long order entering at record 40 with fLongCutoff 0.5 passes when afPredictionLong(40) is 0.5
  ''' or more.
  ''' </summary>
  Public Function FilterByOrder(ByVal oOrder As EldeLin.COrderStrategy, _
                                ByVal afPredictionLong() As Single, ByVal anScoreLong() As Short, _
                                ByVal afPredictionShort() As Single, ByVal anScoreShort() As Short, _
                                ByVal bTargetCutoff As Boolean, _
                                ByVal fLongCutoff As Single, ByVal fShortCutoff As Single) As Boolean
    Dim sNativeInfo As String = String.Empty

    Try
      If oOrder.bLong Then
        If bTargetCutoff Then
          Return (afPredictionLong(oOrder.nSigEntryRec) >= fLongCutoff)
        Else
          ' The Short score is widened to Single before comparing with the cutoff.
          Return (anScoreLong(oOrder.nSigEntryRec) >= fLongCutoff)
        End If
      Else
        If bTargetCutoff Then
          Return (afPredictionShort(oOrder.nSigEntryRec) >= fShortCutoff)
        Else
          Return (anScoreShort(oOrder.nSigEntryRec) >= fShortCutoff)
        End If
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Reads, for each input of the AI block, its measurement name and how many parameter rows it
  ''' has, through a LEFT JOIN so an input without parameters counts 0. Each name is cut at its last
  ''' dot and looked up as a system. For each compiled system whose parameter count differs from the
  ''' row count, it logs the mismatch and rewrites the parameters. It returns True when at least one
  ''' input was rewritten.
  ''' </summary>
  Public Function UpdateMeasurements(ByVal oConnection As OSUtility.CADOConnection, ByVal sUniqueID As String, _
                                     ByVal nAIType As OSUtility.enuAIType, ByVal bDataFilters As Boolean) As Boolean
    ' *****************************************************
    ' This checks to see whether all the parameters for a 
    ' System measurement have been properly stored in the
    ' database.  There seem to be a few cases where any
    ' change to the parameter settings of the system fail
    ' to save correctly and this attempts to resolve that
    ' problem.  At worst it checks and confirms that there
    ' is no problem.
    ' *****************************************************
    Dim sNativeInfo As String = String.Empty
    Dim oReader As System.Data.Common.DbDataReader, oSystem As EldeLin.CSystemBase
    Dim sSQL As String, sMeasurement As String, nNumParameters As Integer
    Dim bError As Boolean, sMeasTable As String, sParamTable As String, nID As Integer, nNumParam As Integer
    Dim nPos As Integer

    Try

      ' The table holding the inputs depends on the AI type, and on data filters for the genetic
      ' algorithm.
      Select Case nAIType
        Case OSUtility.enuAIType.eConditionalLearning
          sMeasTable = sUniqueID & "_Variables"
        Case OSUtility.enuAIType.eGeneticAlgorithm
          sMeasTable = sUniqueID & CStr(IIf(bDataFilters, "_DataFilters", "_GAGenes"))
        Case OSUtility.enuAIType.eNeuralNet
          sMeasTable = sUniqueID & "_NNInputs"
      End Select
      ' Data filters keep their system parameters in a separate table.
      If bDataFilters Then
        sParamTable = sUniqueID & "_FilterParams"
      Else
        sParamTable = sUniqueID & "_SystemParams"
      End If

      ' Get all the System Measurements and the number of parameters defined
      ' for each one.
      sSQL = TL("SELECT [" & sMeasTable & "].Number, [" & sMeasTable & "].Measurement, COUNT([" & _
                    sParamTable & "].Parameter) As NumParam FROM [" & sMeasTable & "] LEFT JOIN [" & _
                    sParamTable & "] ON [" & sMeasTable & "].Number = [" & _
                    sParamTable & "].Number GROUP BY [" & sMeasTable & "].Number, [" & _
                    sMeasTable & "].Measurement")

      ' One result row per input: number, measurement name, and parameter row count.
      oReader = oConnection.GetDataReaderEx(sSQL)

      While oReader.Read()
        nID = CInt(oReader.GetValue(0))
        sMeasurement = oReader.GetString(1)
        nNumParam = CInt(oReader.GetValue(2))

        ' Same split as IsMeasurement: "Sys.Net" is looked up as "Sys", and a name without a dot
        ' is used whole.
        nPos = InStrRev(sMeasurement, ".", , CompareMethod.Binary) - 1
        If nPos > 0 Then
          sMeasurement = Left(sMeasurement, nPos)
        End If
        ' Only handle measurements that are valid
        If gcolAllSystems.Contains(sMeasurement) Then
          oSystem = CVotingEngineLib.CreateSystemObject(CStr(gcolAllSystems.Item(sMeasurement)))

          nNumParameters = oSystem.NumParameters
          If nNumParameters <> nNumParam Then
            ' Only compiled systems are repaired; uncompiled ones are left as stored.
            If CType(oSystem, CPlottableBase).Compiled Then
              bError = True
              Log(TL("Mismatch between number of parameters (%1) in table, and in the system (%2). Re-adding parameters for: %3", nNumParam, nNumParameters, sMeasurement))
              AddMeasurementParameters(oConnection, oSystem, nID, sUniqueID)
            End If
          End If
        End If
      End While

      oReader.Close()
      oReader = Nothing

      Return bError

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Deletes all stored parameter rows for input nNumber, then inserts one row per non-enum
  ''' parameter with its fixed value. The Parameter column keeps the system's own index, so enum
  ''' parameters leave gaps in the numbering.
  ''' </summary>
  Private Sub AddMeasurementParameters(ByVal oConnection As OSUtility.CADOConnection, ByVal oSystem As EldeLin.CSystemBase, _
                                       ByVal nNumber As Integer, ByVal sUniqueID As String)
    ' *****************************************************
    ' Add all the necessary Parameter values for this 
    ' Measurement to the appropriate table
    ' *****************************************************
    Dim sSQL As String, nParam As Integer, nNumParameters As Integer
    Dim asParamNames() As String, afParamValues() As Single

    ' remove all the existing parameters for this measurement.
    sSQL = "DELETE FROM [" & sUniqueID & "_SystemParams] WHERE [Number] = " & CStr(nNumber)
    ' Deleted first, so rows left over from an older parameter list cannot mix with the new ones.
    oConnection.ExecuteNonQuery(sSQL)

    nNumParameters = oSystem.NumParameters
    ReDim asParamNames(nNumParameters - 1)
    ReDim afParamValues(nNumParameters - 1)

    For nParam = 0 To nNumParameters - 1
      If (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) And (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) Then
        asParamNames(nParam) = oSystem.ParameterName(nParam)
        ' Uses the fixed value of each parameter, not its current value.
        afParamValues(nParam) = oSystem.ParameterFixedValue(nParam)
      End If
    Next nParam

    For nParam = 0 To nNumParameters - 1
      If (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) And (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) Then
        ' The parameter name passes through SQLFixup before it is quoted, and the value goes
        ' through NumericToUS before being embedded in the SQL text.
        sSQL = "INSERT INTO [" & sUniqueID & "_SystemParams] ([Number], [Parameter], [ParameterName], [Value]) VALUES (" & _
          CStr(nNumber) & ", " & CStr(nParam) & ", '" & SQLFixup(asParamNames(nParam)) & "', " & NumericToUS(afParamValues(nParam)) & ")"
        oConnection.ExecuteNonQuery(sSQL)
      End If
    Next nParam

  End Sub

  ''' <summary>
  ''' Creates the N-Bar and next-pivot-point stops and loads their settings from the ini file. If
  ''' one was enabled last time it wraps that stop in a Stops block, the pivot-point stop taking
  ''' precedence. Otherwise, when bInitExits is set, it takes the exit block from the saved voting
  ''' tree: first the root block, then the first child, and it accepts either a Stops block or a
  ''' Trade Plans block. bTradePlan tells the caller which of the two outputs to use. If nothing is
  ''' enabled and bInitExits is False, oStops and oTradePlans are left as passed.
  ''' </summary>
  Public Sub InitStops(ByVal oIni As OSUtility.CIni, ByVal sPath As String, ByRef oTradePlans As CBlockTradePlans, ByRef oStops As CBlockStops, _
                       ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, _
                       ByRef bTradePlan As Boolean, ByVal bInitExits As Boolean)
    ' ********************************************************************************************
    ' Initialize the Stops Block for all 3 sections of the form.
    ' Also check if there is a Stops Block in the flowchart. If so, use it created from there.
    ' ********************************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try
      oStopNBar = New OSStops.CStops_NBar
      ' Settings are read before testing Enabled, because Enabled itself comes from the ini file.
      LoadStop(oIni, oStopNBar)
      oStopNPP = New OSStops.CStops_NextPivotPoint
      LoadStop(oIni, oStopNPP)

      'First see if they were enabled from last time
      If oStopNPP.Enabled Then
        oStops = New CBlockStops
        oStops.AddStop(oStopNPP)
        bTradePlan = False
      ElseIf oStopNBar.Enabled Then
        oStops = New CBlockStops
        oStops.AddStop(oStopNBar)
        bTradePlan = False
      ElseIf bInitExits Then
        Dim oVotingTree As New CVotingTree
        ' Loads the strategy flowchart saved at sPath to find its exit block.
        oVotingTree.Load(sPath, "_VotingTree", "")
        If TypeOf oVotingTree.moBlock Is CBlockStops Then
          oStops = New CBlockStops
          ' Sharing the flowchart block's UniqueID makes LoadSettings read that block's saved
          ' settings.
          oStops.UniqueID = oVotingTree.moBlock.UniqueID
          oStops.LoadSettings(sPath, Nothing, Nothing, "")
          Exit Sub
        ElseIf TypeOf oVotingTree.moBlock Is CBlockTradePlans Then
          oTradePlans = New CBlockTradePlans
          oTradePlans.UniqueID = oVotingTree.moBlock.UniqueID
          oTradePlans.LoadSettings(sPath, Nothing, Nothing, "")
          bTradePlan = True
          Exit Sub
        ElseIf oVotingTree.maoTree IsNot Nothing AndAlso oVotingTree.maoTree.Length > 0 Then
          If TypeOf oVotingTree.maoTree(0).moBlock Is CBlockStops Then
            oStops = New CBlockStops
            oStops.UniqueID = oVotingTree.maoTree(0).moBlock.UniqueID
            oStops.LoadSettings(sPath, Nothing, Nothing, "")
            Exit Sub
          ElseIf TypeOf oVotingTree.maoTree(0).moBlock Is CBlockTradePlans Then
            oTradePlans = New CBlockTradePlans
            oTradePlans.UniqueID = oVotingTree.maoTree(0).moBlock.UniqueID
            oTradePlans.LoadSettings(sPath, Nothing, Nothing, "")
            bTradePlan = True
            Exit Sub
          Else
            ' The user is told and the N-Bar stop is switched on as the fallback exit.
            MsgBox(TL("Neither an Orders Block nor a Trade Plans Block was not found in the strategy flowchart. " & _
                      vbCrLf & "An N-Bar target will be used instead."), MsgBoxStyle.OkOnly, "AI Components")
            oStops = New CBlockStops
            oStops.AddStop(oStopNBar)
            oStopNBar.Enabled = True
            Exit Sub
          End If
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Reads one stop's settings from the ini section named after the stop. Enabled defaults to
  ''' False; the other settings default to the stop's current values, and parameters to their fixed
  ''' values. SaveStop writes the same keys, so the two must change together.
  ''' </summary>
  Private Sub LoadStop(ByVal oIni As OSUtility.CIni, ByVal oStop As EldeLin.CStopBase)
    ' ********************************************************************************************
    ' Read Stops from Inifile
    ' ********************************************************************************************
    Dim i As Integer

    With oStop
      .Enabled = oIni.LoadData(.Name, "Enabled", False)
      .UseClosePrice = oIni.LoadData(.Name, "UseClosePrice", .UseClosePrice)
      .Unit = CType(oIni.LoadData(.Name, "Unit", CInt(.Unit)), EldeLin.enuPriceUnit)
      For i = 0 To .NumParameters - 1
        ' Parameters are stored as "Param_0", "Param_1", ... in index order.
        .ParameterValue(i) = oIni.LoadData(.Name, "Param_" & CStr(i), .ParameterFixedValue(i))
      Next i
      ' Term is stored only for stops that use it, defaulting to the short term.
      If .TermUsed Then .Term = CType(oIni.LoadData(.Name, "Term", EldeLin.enuTerm.enuTermShort), EldeLin.enuTerm)
    End With

  End Sub

  ''' <summary>
  ''' Writes the settings LoadStop reads, under the same section and key names.
  ''' </summary>
  Public Sub SaveStop(ByVal oIni As OSUtility.CIni, ByVal oStop As EldeLin.CStopBase)
    ' ********************************************************************************************
    ' Save Stops to Inifile
    ' ********************************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim i As Integer

    Try

      With oStop
        oIni.SaveData(.Name, "Enabled", .Enabled)
        oIni.SaveData(.Name, "UseClosePrice", .UseClosePrice)
        oIni.SaveData(.Name, "Unit", CInt(.Unit))
        For i = 0 To .NumParameters - 1
          oIni.SaveData(.Name, "Param_" & CStr(i), .ParameterValue(i))
        Next i
        If .TermUsed Then oIni.SaveData(.Name, "Term", CInt(.Term))
      End With

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Asks the trade plans or the stops block for the order that would result from a single long or
  ''' short entry at nRec. It returns the first order and its length in bars (exit record minus
  ''' entry record). It returns False when the block produces no order.
  ''' </summary>
  Public Function GetTargetOrders(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal oDP As EldeLin.COTDPBase, ByVal oSymbol As EldeLin.INSSymbol, _
                                  ByVal bTradePlan As Boolean, ByVal oTradePlans As CBlockTradePlans, ByVal oStops As CBlockStops, _
                                  ByVal tSettings As EldeLin.TypeAnalyzeSettings, ByVal oResult As EldeLin.CVotingResultBase, _
                                  ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                  ByVal sUniqueID As String, ByVal sStrategyName As String, ByRef nBarsInTrade As Integer, _
                                  ByRef oOrder As EldeLin.COrderStrategy) As Boolean
    ' *******************************************************************************************
    ' This calls the Stop Block or the Trade Plans Block, optimized for performance (not calling
    ' them for every record.
    ' *******************************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim anSig() As Integer
    Dim aoOrders() As EldeLin.COrderStrategy

    Try

      ' A signal array the length of the provider with only nRec set, so the block evaluates exits
      ' for that one entry.
      ReDim anSig(oDP.NumRec - 1)
      anSig(nRec) = CInt(IIf(bLong, EldeLin.enuSignals.enuSignalsLong, EldeLin.enuSignals.enuSignalsShort))
      Dim nEntryType As EldeLin.ITradePlan.enuEntryType = CType(IIf(bLong, EldeLin.ITradePlan.enuEntryType.enuLongs, EldeLin.ITradePlan.enuEntryType.enuShorts), EldeLin.ITradePlan.enuEntryType)

      If bTradePlan Then
        ' Trade plans are selected by entry direction rather than by signal scores.
        oTradePlans.GetStops(oDP, anSig, nRec, oSymbol, tSettings, oTradePlans.UniqueID, sStrategyName, nEntryType, aoOrders)
      Else
        oStops.GetStops(oDP, anSig, anLongScore, anShortScore, nRec, oSymbol, tSettings, oResult, aoOrders, Nothing)
      End If
      ' No order means no exit could be found for this entry.
      If aoOrders Is Nothing OrElse aoOrders.Length = 0 Then Return False

      oOrder = aoOrders(0)
      nBarsInTrade = aoOrders(0).nSigExitRec - aoOrders(0).nSigEntryRec
      Return True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Average per-bar return over the trade's bars (nRec + 1 to nRec + nBarsInTrade), divided by the
  ''' ATR at entry plus the root-mean-square deviation of those returns, and negated for shorts. For
  ''' closes 100, 102, 101 over 2 bars: returns are 0.02 and -0.0098, the mean is 0.0051 and the
  ''' deviation 0.0149. With ATR 1.5 the ratio is 0.0051 / 1.5149 = 0.0034.
  ''' </summary>
  Public Function SignalToNoiseRatio(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, _
                                     ByVal oDP As EldeLin.COTDPBase) As Single
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, fSignal As Single, fNormalizedRange As Single, fSignalToNoiseRatio As Single

    Try

      ' Each term is a fractional close-to-close change, so records nRec through nRec +
      ' nBarsInTrade must exist.
      For nRecord = nRec + 1 To nRec + nBarsInTrade
        fSignal += (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) - DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)) / DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)
      Next nRecord
      If nBarsInTrade > 0 Then fSignal /= nBarsInTrade

      For nRecord = nRec + 1 To nRec + nBarsInTrade
        fNormalizedRange += CSng((((DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) - DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)) / DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)) - fSignal) ^ 2)
      Next nRecord
      ' Square root of the mean squared deviation, the population standard deviation of the
      ' returns.
      fNormalizedRange = CSng((fNormalizedRange / nBarsInTrade) ^ (1 / 2))

      ' A denominator of zero or below returns the largest or smallest Single according to the
      ' sign of the average return, and this value is returned as is.
      If (DirectCast(oDP, EldeLin.CNSDPBase).ATR(nRec) + fNormalizedRange) <= 0 Then
        SignalToNoiseRatio = CSng(IIf(fSignal > 0, Single.MaxValue, Single.MinValue))
      Else
        fSignalToNoiseRatio = fSignal / (DirectCast(oDP, EldeLin.CNSDPBase).ATR(nRec) + fNormalizedRange)
        If bLong Then
          Return fSignalToNoiseRatio
        Else
          Return -fSignalToNoiseRatio
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Divides the trade's profit by 1 plus the sum of per-bar adverse excursions, so trades with
  ''' larger swings score lower. For a long, each bar adds the larger of the drop from the previous
  ''' close to the low (as a fraction of that close) and the bar's range (as a fraction of its
  ''' high), floored at 0. For example, profit 2 and a sum of 0.25 give 1.6.
  ''' </summary>
  Public Function Excursion(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal fProfitPerTrade As Single, _
                            ByVal oDP As EldeLin.COTDPBase) As Single
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, fSumNormEx As Single

    Try

      For nRecord = nRec + 1 To nRec + nBarsInTrade
        If bLong Then
          fSumNormEx += System.Math.Max(System.Math.Max((DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1) - DirectCast(oDP, EldeLin.CNSDPBase).Low(nRecord)) / DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1), (DirectCast(oDP, EldeLin.CNSDPBase).High(nRecord) - DirectCast(oDP, EldeLin.CNSDPBase).Low(nRecord)) / DirectCast(oDP, EldeLin.CNSDPBase).High(nRecord)), 0)
        Else
          ' For a short, the first term uses the high instead of the low, and the range is taken
          ' as a fraction of the low.
          fSumNormEx += System.Math.Max(System.Math.Max((DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1) - DirectCast(oDP, EldeLin.CNSDPBase).High(nRecord)) / DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1), (DirectCast(oDP, EldeLin.CNSDPBase).High(nRecord) - DirectCast(oDP, EldeLin.CNSDPBase).Low(nRecord)) / DirectCast(oDP, EldeLin.CNSDPBase).Low(nRecord)), 0)
        End If
      Next nRecord

      Return fProfitPerTrade / (1 + fSumNormEx)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Average per-bar return over the trade divided by the average ATR over the same bars, negated
  ''' for shorts. A mean return of 0.004 with mean ATR 2 gives 0.002 for a long and -0.002 for a
  ''' short.
  ''' </summary>
  Public Function WildersRisk(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase) As Single
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, fSignal As Single, fAverageTrueRange As Single, fJ_Wilder As Single

    Try

      For nRecord = nRec + 1 To nRec + nBarsInTrade
        fSignal += (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) - DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)) / DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1)
      Next nRecord
      If nBarsInTrade > 0 Then fSignal /= nBarsInTrade

      For nRecord = nRec + 1 To nRec + nBarsInTrade
        ' ATR is averaged over the trade's bars, not taken at entry as in SignalToNoiseRatio.
        fAverageTrueRange += DirectCast(oDP, EldeLin.CNSDPBase).ATR(nRecord)
      Next nRecord
      If nBarsInTrade > 0 Then fAverageTrueRange /= nBarsInTrade

      ' A non-positive ATR gives the largest or smallest Single by the sign of the mean return,
      ' returned as is.
      If fAverageTrueRange <= 0 Then
        WildersRisk = CSng(IIf(fSignal > 0, Single.MaxValue, Single.MinValue))
      Else
        fJ_Wilder = fSignal / fAverageTrueRange
        If bLong Then
          Return fJ_Wilder
        Else
          Return -fJ_Wilder
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Number of ticks between the highest high and the lowest low over the trade's bars. For high
  ''' 105, low 100 and tick 0.25 the result is 20. The provider's tick size is used unless it is 0,
  ''' in which case fTickSize is. Entry on the last record returns 0.
  ''' </summary>
  Public Function Range(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase, ByVal fTickSize As Single) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, fLowest As Single, fHighest As Single, dTickSize As Double

    Try

      If nRec >= (DirectCast(oDP, EldeLin.CNSDPBase).NumRec - 1) Then Return 0
      ' The lowest low starts at the first trade bar's high, so any of its lows replaces it. The
      ' highest high starts at 0, which any positive price exceeds.
      fLowest = DirectCast(oDP, EldeLin.CNSDPBase).High(nRec + 1)

      For nRecord = nRec + 1 To nRec + nBarsInTrade
        fHighest = System.Math.Max(DirectCast(oDP, EldeLin.CNSDPBase).High(nRecord), fHighest)
        fLowest = System.Math.Min(DirectCast(oDP, EldeLin.CNSDPBase).Low(nRecord), fLowest)
      Next nRecord

      dTickSize = CDbl(IIf(DirectCast(oDP, EldeLin.CNSDPBase).TickSize <> 0, DirectCast(oDP, EldeLin.CNSDPBase).TickSize, fTickSize))
      ' CInt rounds the tick count to the nearest integer, with halves going to the even number.
      Return CInt((fHighest - fLowest) / dTickSize)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Ticks between the open of the first trade bar and the close of the last, ignoring direction.
  ''' Open 100 and close 102.5 with tick 0.5 give 5. Entry on the last record returns 0.
  ''' </summary>
  Public Function NetRange(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase, ByVal fTickSize As Single) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim dTickSize As Double

    Try

      If nRec >= (DirectCast(oDP, EldeLin.CNSDPBase).NumRec - 1) Then Return 0

      dTickSize = CDbl(IIf(DirectCast(oDP, EldeLin.CNSDPBase).TickSize <> 0, DirectCast(oDP, EldeLin.CNSDPBase).TickSize, fTickSize))
      Return CInt(System.Math.Abs(DirectCast(oDP, EldeLin.CNSDPBase).Open(nRec + 1) - DirectCast(oDP, EldeLin.CNSDPBase).Close(nRec + nBarsInTrade)) / dTickSize)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Counts how often bar colour flips during the trade. A bar is up when its close is at or above
  ''' its open. From up, a bar with close below open counts as a flip; from down, the close must be
  ''' strictly above the open, so a flat bar keeps the down state. Up, down, flat, up gives 2 flips.
  ''' </summary>
  Public Function RangeSignChanges(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, bPositiveDirection As Boolean, nChanges As Integer

    Try

      If nRec >= (DirectCast(oDP, EldeLin.CNSDPBase).NumRec - 1) Then Return 0

      ' The first trade bar sets the starting state and is not counted itself.
      bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRec + 1) >= DirectCast(oDP, EldeLin.CNSDPBase).Open(nRec + 1))

      For nRecord = nRec + 2 To nRec + nBarsInTrade
        If bPositiveDirection Then
          bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) >= DirectCast(oDP, EldeLin.CNSDPBase).Open(nRecord))
          If Not bPositiveDirection Then
            nChanges += 1
          End If
        Else
          bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) > DirectCast(oDP, EldeLin.CNSDPBase).Open(nRecord))
          If bPositiveDirection Then
            nChanges += 1
          End If
        End If
      Next nRecord

      Return nChanges

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Same flip count as RangeSignChanges, but direction is close against the previous close. Closes
  ''' 10, 11, 12, 11, 11, 13 give up, up, down, down (an equal close stays down), up: 2 flips.
  ''' </summary>
  Public Function DirectionChanges(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase) As Integer
    Dim sNativeInfo As String = String.Empty
    Dim nRecord As Integer, bPositiveDirection As Boolean, nChanges As Integer

    Try

      If nRec >= (DirectCast(oDP, EldeLin.CNSDPBase).NumRec - 1) Then Return 0

      bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRec + 1) >= DirectCast(oDP, EldeLin.CNSDPBase).Close(nRec))

      For nRecord = nRec + 2 To nRec + nBarsInTrade
        If bPositiveDirection Then
          bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) >= DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1))
          If Not bPositiveDirection Then
            nChanges += 1
          End If
        Else
          bPositiveDirection = (DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord) > DirectCast(oDP, EldeLin.CNSDPBase).Close(nRecord - 1))
          If bPositiveDirection Then
            nChanges += 1
          End If
        End If
      Next nRecord

      Return nChanges

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Estimates a fractal exponent from the closes after entry. Bar index and close are each scaled
  ''' to 0..1 over records nRec + 1 to nRec + lookback, the length of the resulting path is
  ''' measured, and 1 - ln(length) / ln(2 * (lookback - 1)) is returned. A straight path from (0,0)
  ''' to (1,1) with lookback 10 has length 1.414, giving 1 - 0.347 / 2.890 = 0.88. Any failed step
  ''' returns 0.
  ''' </summary>
  Public Function HurstExponent(ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase, ByVal fLookback As Single) As Single
    Dim sNativeInfo As String = String.Empty
    Dim i As Integer, AfXValue() As Single, AfYValue() As Single
    Dim AfNormX() As Single, AfNormY() As Single
    Dim fLength As Double, fExponent As Single

    Try
      ReDim AfXValue(oDP.NumRec - 1)
      ' A negative lookback means "use the trade length".
      If fLookback < 0 Then fLookback = nBarsInTrade

      For i = 0 To oDP.NumRec - 1
        ' X is the bar index itself, so after scaling the points are evenly spaced from 0 to 1.
        AfXValue(i) = i
      Next i
      AfYValue = DirectCast(oDP, EldeLin.CNSDPBase).ArrClose()

      ' The window must lie inside the data; otherwise NormalizeValues fails and 0 is returned.
      If Not NormalizeValues(AfXValue, AfYValue, (nRec + 1), nRec + CInt(fLookback), AfNormX, AfNormY) Then
        Return 0
      End If

      If Not GetLength(AfNormX, AfNormY, fLength) Then
        Return 0
      End If

      If Not CalculateExponent(fLength, CInt(fLookback), fExponent) Then
        Return 0
      End If

      Return fExponent

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Min-max scales records StartRec to EndRec of both arrays into 0..1, giving new arrays of
  ''' EndRec - StartRec + 1 points. It returns False for a negative start, a start after the end, an
  ''' end past the arrays, or arrays of different length. X values 5, 6, 7 become 0, 0.5, 1. A
  ''' window with equal values makes the delta zero, and Single division by zero then gives NaN or
  ''' infinity rather than an exception.
  ''' </summary>
  Friend Function NormalizeValues(ByRef afXValues() As Single, ByRef afYValues() As Single, ByVal StartRec As Integer, _
                           ByVal EndRec As Integer, ByRef NormX() As Single, ByRef NormY() As Single) As Boolean
    '***************************************************************
    'this normalizes the value arrays passed
    '***************************************************************
    If (StartRec < 0) Then
      Return False
    End If

    If (StartRec > EndRec) Then
      Return False
    End If

    If (EndRec > afXValues.Length - 1) Then
      Return False
    End If

    If (afXValues.Length <> afYValues.Length) Then
      Return False
    End If

    Dim n As Integer = 0
    Dim xMax As Single
    Dim xMin As Single
    Dim yMax As Single
    Dim yMin As Single

    n = (EndRec - StartRec) + 1

    ' Extremes start at the first point of the window, so only the rest of the window needs
    ' scanning.
    xMax = afXValues(StartRec)
    xMin = afXValues(StartRec)
    yMax = afYValues(StartRec)
    yMin = afYValues(StartRec)

    Dim i As Integer

    For i = StartRec + 1 To EndRec
      If (afXValues(i) > xMax) Then
        xMax = afXValues(i)
      End If
      If (afXValues(i) < xMin) Then
        xMin = afXValues(i)
      End If
      If (afYValues(i) > yMax) Then
        yMax = afYValues(i)
      End If
      If (afYValues(i) < yMin) Then
        yMin = afYValues(i)
      End If
    Next i

    ReDim NormX(n - 1)
    ReDim NormY(n - 1)

    Dim xDelta As Single
    Dim yDelta As Single

    xDelta = xMax - xMin
    yDelta = yMax - yMin
    For i = 0 To n - 1
      NormX(i) = (afXValues(StartRec + i) - xMin) / (xDelta)
      NormY(i) = (afYValues(StartRec + i) - yMin) / (yDelta)
    Next i

    Return True
  End Function

  ''' <summary>
  ''' Sums the straight-line distances between consecutive scaled points, the length of the path
  ''' through them. Points (0,0), (0.5,1), (1,0) give 1.118 + 1.118 = 2.236. It needs at least two
  ''' points and arrays of equal length.
  ''' </summary>
  Friend Function GetLength(ByRef NormX() As Single, ByRef NormY() As Single, ByRef fLength As Double) As Boolean
    '***************************************************************
    ' this calcuates the length of the array
    '***************************************************************

    Dim NLen As Integer
    NLen = NormX.Length
    If (NormX.Length <> NormY.Length) Then
      Return False
    End If
    If (NormX.Length < 2) Then
      Return False
    End If

    Dim i As Integer

    fLength = 0
    For i = 0 To NLen - 2
      fLength = fLength + Math.Sqrt((NormX(i) - NormX(i + 1)) ^ 2 + (NormY(i) - NormY(i + 1)) ^ 2)
    Next i
    Return True
  End Function

  ''' <summary>
  ''' Exponent from path length and point count: 1 - ln(fLength) / ln(2 * (nCount - 1)). Length 2
  ''' with 5 points gives 1 - 0.693 / 2.079 = 0.667. A non-positive length, or one point or fewer,
  ''' returns False.
  ''' </summary>
  Friend Function CalculateExponent(ByVal fLength As Double, ByVal nCount As Integer, ByRef fExponent As Single) As Boolean
    '***************************************************************
    'Calculates the exponent
    '***************************************************************

    If (fLength <= 0) Then
      Return False
    End If

    If (nCount <= 1) Then
      Return False
    End If

    fExponent = CSng(1 - Math.Log(fLength) / Math.Log(2 * (nCount - 1)))
    Return True
  End Function

  ''' <summary>
  ''' Runs the long or short target script (named path + "TargetLong" or "TargetShort", as
  ''' SaveInputScripts saves it) over the provider. It returns its value at the trade's last bar,
  ''' nRec + nBarsInTrade. A failed run, or a bar past the end of the data, returns 0.
  ''' </summary>
  Public Function VBATarget(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As EldeLin.COTDPBase, _
                            ByVal sVBAPath As String) As Single
    Dim sNativeInfo As String = String.Empty
    Dim oColl As OSIndi.CIndicatorLib, afData() As Single, bVal As Boolean
    Dim oVBAFloat As OSVBA.CVBAFuncFloat

    Try

      ' The script computes its indicators through a fresh indicator library.
      oColl = New OSIndi.CIndicatorLib
      oVBAFloat = New OSVBA.CVBAFuncFloat(sVBAPath & "Target" & CStr(IIf(bLong, "Long", "Short")))
      If oVBAFloat Is Nothing Then Return 0
      bVal = oVBAFloat.GetFloatData(DirectCast(oDP, EldeLin.CNSDPBase), DirectCast(oColl, EldeLin.CIndicatorLibBase), afData)
      oVBAFloat.Dispose()

      If Not bVal Then Return 0

      If (nRec + nBarsInTrade) > afData.Length - 1 Then Return 0
      If afData Is Nothing Then Return 0
      Return afData(nRec + nBarsInTrade)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function


#Region " Conversions "

  ''' <summary>
  ''' Upgrades an older AI block layout in place. Each row of the old inputs table (_Chromosome for
  ''' the GA, _Inputs otherwise) is rebuilt, with its measurements and parameters, as one formula
  ''' string, and written to _GAGenes or _NNInputs. System parameters go to _SystemParams, and the
  ''' three old tables are dropped at the end. A formula is the first measurement's short name with
  ''' parameters and bars-ago, then optionally an operator and a second measurement, then optionally
  ''' "(...) / " and a normalising measurement. When a measurement has different long and short
  ''' names, separate Long and Short rows are written; otherwise one row with signal None.
  ''' </summary>
  Public Sub ConvertToOT2006(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String, ByVal bGA As Boolean, ByVal sPath As String)
    ' *******************************************************************************************
    ' Upgrades tables to 2006.1 format (for the Save As New in GA and NN)
    ' *******************************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim dtMeasurements As DataTable, dtInputs As DataTable, dtParameters As DataTable
    Dim dvParams As DataView, dsDR As DataSet
    Dim sSQL As String, nID As Integer, nIndex As Integer, nInput As Integer, nParam As Integer
    Dim sMeasurement1 As String, sMeasurement2 As String, sMeasurement3 As String, sMeasurementType As String
    Dim nAgo1 As Integer, nAgo2 As Integer, nTolerance As Integer
    Dim sSymbol As String, nTimeframe As Integer
    Dim bIsIndicator1 As Boolean, bIsSystem1 As Boolean, sClassName As String
    Dim oIndicator As EldeLin.CIndicatorBase, oIndicator2 As EldeLin.CIndicatorBase, oIndicator3 As EldeLin.CIndicatorBase
    Dim oSystem As EldeLin.CSystemBase, nPos As Integer, sCategory As String
    Dim sOperator As String
    Dim nSignal As OSUtility.enuAISignalType
    Dim nType As OSUtility.enuAIMeasurementType
    Dim sBase As String
    Dim bChanged As Boolean, bChanged1 As Boolean, bChanged2 As Boolean, bChanged3 As Boolean
    Dim sShort1 As String, sShortSell1 As String, sShort2 As String, sShortSell2 As String, sShort3 As String, sShortSell3 As String
    Dim afParams1() As Single, bEnum1 As Boolean, asEnum1() As String, anIndexEnum1() As Integer, anRemoved1() As Integer
    Dim bFullCondition1 As Boolean, bFullConditionSell1 As Boolean
    Dim afParams2() As Single, bEnum2 As Boolean, asEnum2() As String, anIndexEnum2() As Integer, anRemoved2() As Integer
    Dim bFullCondition2 As Boolean, bFullConditionSell2 As Boolean
    Dim afParams3() As Single, bEnum3 As Boolean, asEnum3() As String, anIndexEnum3() As Integer, anRemoved3() As Integer
    Dim bFullCondition3 As Boolean, bFullConditionSell3 As Boolean
    Dim bPredicate As Boolean, bNormalization As Boolean
    Dim vbaBuildingBlocksMgr As OSVBA.CFormulaBuildingBlocksMgr, sTable As String
    Dim nIterationsLong As Integer, nIterationsShort As Integer

    Try

      ' Set once before the loop; the per-row resets below cover the enum and condition fields but
      ' not these.
      sBase = Nothing
      sSymbol = Nothing
      oIndicator2 = Nothing
      oIndicator3 = Nothing
      sOperator = Nothing
      sShort2 = Nothing
      sShortSell2 = Nothing
      afParams2 = Nothing
      sShort3 = Nothing
      sShortSell3 = Nothing
      afParams3 = Nothing

      Try
        ' If any old table is missing there is nothing to convert; leaving through Exit Sub still
        ' runs the Finally that disposes the tables.
        If Not oConn.TableExists(sUniqueID & "_Measurements") Then Exit Sub
        dtMeasurements = oConn.GetDataTable("SELECT * FROM [" & sUniqueID & "_Measurements] ORDER BY Name ASC", sUniqueID & "_Measurements")
        If Not oConn.TableExists(sUniqueID & "_Parameters") Then Exit Sub
        dtParameters = oConn.GetDataTable("SELECT * FROM [" & sUniqueID & "_Parameters] ORDER BY Name ASC, Parameter ASC", sUniqueID & "_Parameters")
        If Not oConn.TableExists(sUniqueID & CStr(IIf(bGA, "_Chromosome", "_Inputs"))) Then Exit Sub
        dtInputs = oConn.GetDataTable("SELECT * FROM [" & sUniqueID & CStr(IIf(bGA, "_Chromosome] ", "_Inputs] ")) & "ORDER BY Number ASC", sUniqueID & CStr(IIf(bGA, "_Chromosome", "_Inputs")))

        ' The target tables are emptied first, so the conversion writes them from scratch.
        If oConn.TableExists(sUniqueID & "_SystemParams") Then
          oConn.ExecuteNonQuery("DELETE FROM [" & sUniqueID & "_SystemParams]")
        End If
        If oConn.TableExists(sUniqueID & CStr(IIf(bGA, "_GAGenes", "_NNInputs"))) Then
          oConn.ExecuteNonQuery("DELETE FROM [" & sUniqueID & CStr(IIf(bGA, "_GAGenes]", "_NNInputs]")))
        End If
        ' Links measurements and parameters on their Name columns in one DataSet.
        dsDR = OSUtility.CADOConnection.ConnectTables("Parameters", dtMeasurements, "Name", dtParameters, "Name")

        ' For the GA, iteration counts come from the long and short info tables when those exist,
        ' otherwise 0; they are written with each gene.
        If bGA Then
          Dim oGA As New OSGeneticAlgorithmSolver.CGeneticAlgorithm
          With oGA
            .Name = sUniqueID
            .Path = sPath
            sTable = sUniqueID & "_Info-L"
            If oConn.TableExists(sTable) Then
              .GetNoOfIterations(True, Date.MinValue, nIterationsLong)
            Else
              nIterationsLong = 0
            End If
            sTable = sUniqueID & "_Info-S"
            If oConn.TableExists(sTable) Then
              .GetNoOfIterations(True, Date.MinValue, nIterationsShort)
            Else
              nIterationsShort = 0
            End If
          End With
        End If

        ' A shared manager that supplies short names, enum fields and the class names to skip.
        vbaBuildingBlocksMgr = OSVBA.CFormulaBuildingBlocksMgr.GetInstance()

        For nInput = 0 To dtInputs.Rows.Count - 1
          ' Per-row resets, so one input's enum or short-name state cannot leak into the next.
          bChanged1 = False
          bChanged2 = False
          bChanged3 = False
          bChanged = False
          bEnum1 = False
          asEnum1 = Nothing
          anIndexEnum1 = Nothing
          bFullCondition1 = False
          bFullConditionSell1 = False
          anRemoved1 = Nothing
          bEnum2 = False
          asEnum2 = Nothing
          anIndexEnum2 = Nothing
          bFullCondition2 = False
          bFullConditionSell2 = False
          anRemoved2 = Nothing
          bEnum3 = False
          asEnum3 = Nothing
          anIndexEnum3 = Nothing
          bFullCondition3 = False
          bFullConditionSell3 = False
          anRemoved3 = Nothing
          ' Deleted rows skip the measurement lookup and do not advance nID.
          If dtInputs.Rows(nInput).RowState <> DataRowState.Deleted Then
            ' New input numbers count from 1; an input split into long and short rows uses two
            ' numbers.
            nID += 1
            sMeasurement1 = CStr(dtInputs.Rows(nInput).Item("Measurement1"))
            ' Gives the measurement's class key and its row, from which Symbol and Timeframe are
            ' read.
            sMeasurementType = FindMeasurementType(dtMeasurements, sMeasurement1, nIndex)
            sSymbol = CStr(dtMeasurements.Rows(nIndex).Item("Symbol"))
            nTimeframe = CInt(dtMeasurements.Rows(nIndex).Item("Timeframe"))

            ' The class key decides whether the measurement is rebuilt as an indicator formula or
            ' as a system input.
            bIsIndicator1 = gcolAllIndicators.Contains(sMeasurementType)
            bIsSystem1 = gcolAllSystems.Contains(sMeasurementType)

            If bIsIndicator1 Then
              sClassName = CStr(gcolAllIndicators.Item(sMeasurementType))
              ' Exit Sub ends the whole conversion here: the old tables are not dropped, and rows
              ' already written stay in the new tables.
              If vbaBuildingBlocksMgr.IsIgnoreClassNames(sClassName) Then Exit Sub

              ' Stored parameter values for this measurement, in Parameter order.
              afParams1 = GetParameterArray(dtParameters, sMeasurement1)
              oIndicator = CVotingEngineLib.CreateIndicatorObject(sClassName)
              'This happens when a user drops an indicator that added parameters in a later version but data was mined then with the old indicator with fewer parameters
              If afParams1.Length <> oIndicator.NumParameters Then
                afParams1 = LoadDefaultParameters(oIndicator)
              End If

              ' Enum parameters are written by name instead of by number in the formula.
              bEnum1 = vbaBuildingBlocksMgr.HasEnumerationField(sClassName, afParams1, asEnum1, anIndexEnum1)
              ' Short names for the long (True) and short (False) side. A set condition flag means
              ' the name already holds its parameters, so none are appended.
              sShort1 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams1, bFullCondition1, True)
              sShortSell1 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams1, bFullConditionSell1, False)
              ' No direct short name: an enum-based name is tried, which may drop some parameters
              ' (anRemoved1); failing that, the indicator's own short name with all parameters is
              ' used.
              If sShort1.Length = 0 Then
                If vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, True, afParams1, anRemoved1, sShort1) Then
                  sBase = sShort1 & GetParameters(afParams1, bEnum1, asEnum1, anIndexEnum1, anRemoved1, IsIndicator(sShort1))
                  vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, False, afParams1, anRemoved1, sShortSell1)
                Else
                  sBase = oIndicator.ShortName & GetParameters(afParams1, bEnum1, asEnum1, anIndexEnum1, Nothing, IsIndicator(oIndicator.ShortName))
                End If
              Else
                sBase = sShort1
                If Not bFullCondition1 Then
                  sBase &= GetParameters(afParams1, bEnum1, asEnum1, anIndexEnum1, Nothing, IsIndicator(sShort1))
                End If
              End If
              ' Different long and short names mean this input needs separate long and short rows.
              bChanged1 = (sShort1 <> sShortSell1)

              nAgo1 = CInt(dtInputs.Rows(nInput).Item("NumBarsAgo1"))
              ' Bars-ago is appended in brackets, e.g. "RSI (14) [2]".
              If nAgo1 <> 0 Then
                sBase &= "[" & CStr(nAgo1) & "]"
              End If
              ' Default type, changed to Boolean below when a comparison operator is found.
              nType = OSUtility.enuAIMeasurementType.enuMeasurement
              ' A non-empty second measurement turns the input into "A operator B".
              bPredicate = (CStr(dtInputs.Rows(nInput).Item("Measurement2")).Length > 0)
              If bPredicate Then
                sMeasurement2 = CStr(dtInputs.Rows(nInput).Item("Measurement2"))
                sMeasurementType = FindMeasurementType(dtMeasurements, sMeasurement2, nIndex)
                sClassName = CStr(gcolAllIndicators.Item(sMeasurementType))

                afParams2 = GetParameterArray(dtParameters, sMeasurement2)

                oIndicator2 = CVotingEngineLib.CreateIndicatorObject(sClassName)

                'This happens when a user drops an indicator that added parameters in a later version but data was mined then with the old indicator with fewer parameters
                If afParams2.Length <> oIndicator2.NumParameters Then
                  afParams2 = LoadDefaultParameters(oIndicator2)
                End If

                bEnum2 = vbaBuildingBlocksMgr.HasEnumerationField(sClassName, afParams2, asEnum2, anIndexEnum2)
                sShort2 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams2, bFullCondition2, True)
                sShortSell2 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams2, bFullConditionSell2, False)

                sOperator = CStr(dtInputs.Rows(nInput).Item("Operator"))
                ' The operator is written with a space on each side, e.g. "A > B".
                sBase &= " " & sOperator & " "

                If sShort2.Length = 0 Then
                  If vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, True, afParams2, anRemoved2, sShort2) Then
                    sBase &= sShort2 & GetParameters(afParams2, bEnum2, asEnum2, anIndexEnum2, anRemoved2, IsIndicator(sShort2))
                    vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, False, afParams2, anRemoved2, sShortSell2)
                  Else
                    sBase &= oIndicator2.ShortName & GetParameters(afParams2, bEnum2, asEnum2, anIndexEnum2, Nothing, IsIndicator(oIndicator2.ShortName))
                  End If
                Else
                  sBase &= sShort2
                  If Not bFullCondition2 Then
                    sBase &= GetParameters(afParams2, bEnum2, asEnum2, anIndexEnum2, Nothing, IsIndicator(sBase))
                  End If
                End If

                bChanged2 = (sShort2 <> sShortSell2)

                nAgo2 = CInt(dtInputs.Rows(nInput).Item("NumBarsAgo2"))
                If nAgo2 <> 0 Then
                  sBase &= "[" & CStr(nAgo2) & "]"
                End If

                ' Only ">" and "<" make the input Boolean; any other operator keeps the numeric
                ' type.
                If sOperator = ">" Or sOperator = "<" Then
                  nType = OSUtility.enuAIMeasurementType.enuBoolean
                End If
              End If
              ' A non-empty Normalization column divides the whole expression by a third
              ' measurement.
              bNormalization = (CStr(dtInputs.Rows(nInput).Item("Normalization")).Length > 0)
              If bNormalization Then
                sMeasurement3 = CStr(dtInputs.Rows(nInput).Item("Normalization"))
                sMeasurementType = FindMeasurementType(dtMeasurements, sMeasurement3, nIndex)
                sClassName = CStr(gcolAllIndicators.Item(sMeasurementType))

                afParams3 = GetParameterArray(dtParameters, sMeasurement3)

                oIndicator3 = CVotingEngineLib.CreateIndicatorObject(sClassName)
                'This happens when a user drops an indicator that added parameters in a later version but data was mined then with the old indicator with fewer parameters
                If afParams3.Length <> oIndicator3.NumParameters Then
                  afParams3 = LoadDefaultParameters(oIndicator3)
                End If

                bEnum3 = vbaBuildingBlocksMgr.HasEnumerationField(sClassName, afParams3, asEnum3, anIndexEnum3)
                sShort3 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams3, bFullCondition3, True)
                sShortSell3 = vbaBuildingBlocksMgr.GetShortNameFromClassName(sClassName, afParams3, bFullConditionSell3, False)
                ' The existing expression is wrapped before dividing, e.g. "(A > B) / C".
                sBase = "(" & sBase & ") / "

                If sShort3.Length = 0 Then
                  If vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, True, afParams3, anRemoved3, sShort3) Then
                    sBase &= sShort3 & GetParameters(afParams3, bEnum3, asEnum3, anIndexEnum3, anRemoved3, IsIndicator(sShort3))
                    vbaBuildingBlocksMgr.GetShortNameByEnum(sClassName, False, afParams3, anRemoved3, sShortSell3)
                  Else
                    sBase &= oIndicator3.ShortName & GetParameters(afParams3, bEnum3, asEnum3, anIndexEnum3, Nothing, IsIndicator(oIndicator3.ShortName))
                  End If
                Else
                  sBase &= sShort3
                  If Not bFullCondition3 Then
                    sBase &= GetParameters(afParams3, bEnum3, asEnum3, anIndexEnum3, Nothing, IsIndicator(sShort3))
                  End If
                End If

                bChanged3 = (sShort3 <> sShortSell3)

              End If
              ' Indicator inputs get tolerance -1.
              nTolerance = -1
              bChanged = bChanged1 Or bChanged2 Or bChanged3
              ' Rebuilds the expression from the long names and writes a Long row, then from the
              ' short names and writes a Short row. A measurement whose names do not differ keeps
              ' the indicator's own short name on both rows.
              If bChanged Then
                nSignal = OSUtility.enuAISignalType.enuLong
                sBase = CStr(IIf(bChanged1, sShort1, oIndicator.ShortName))
                sBase &= CStr(IIf(bFullCondition1, "", GetParameters(afParams1, bEnum1, asEnum1, anIndexEnum1, anRemoved1, IsIndicator(sBase)))) & _
                                    CStr(IIf(nAgo1 <> 0, "[" & CStr(nAgo1) & "]", ""))

                If bPredicate Then
                  sBase &= " " & sOperator & " " & CStr(IIf(bChanged2, sShort2, oIndicator2.ShortName)) & _
                                  CStr(IIf(bFullCondition2, "", (GetParameters(afParams2, bEnum2, asEnum2, anIndexEnum2, anRemoved2, IsIndicator(CStr(IIf(bChanged2, sShort2, oIndicator2.ShortName))))))) & _
                                  CStr(IIf(nAgo2 <> 0, "[" & CStr(nAgo2) & "]", ""))
                End If
                If bNormalization Then
                  sBase = "(" & sBase & ") / " & CStr(IIf(bChanged3, sShort3, oIndicator3.ShortName)) & _
                                  CStr(IIf(bFullCondition3, "", (GetParameters(afParams3, bEnum3, asEnum3, anIndexEnum3, anRemoved3, IsIndicator(CStr(IIf(bChanged3, sShort3, oIndicator3.ShortName)))))))
                End If

                ' GA rows also get both Disabled flags set to False and an iteration count.
                sSQL = "INSERT INTO [" & sUniqueID & CStr(IIf(bGA, "_GAGenes", "_NNInputs")) & "] ([Number], [Measurement], [Symbol], [Tolerance], [Signal], [Type]" & _
                        CStr(IIf(bGA, ", [DisabledLong], [DisabledShort], [IterationsLong], [IterationsShort]", "")) & _
                        ") VALUES (" & CStr(nID) & ", '" & _
                        SQLFixup(sBase) & "', '" & SQLFixup(sSymbol) & "', " & _
                        CStr(nTolerance) & ", " & CStr(CInt(nSignal)) & ", " & CStr(CInt(nType)) & _
                        CStr(IIf(bGA, ", False, False, " & CStr(nIterationsLong) & ", " & CStr(0), "")) & ")"
                oConn.ExecuteNonQuery(sSQL)
                ' The Short row takes the next input number.
                nID += 1
                nSignal = OSUtility.enuAISignalType.enuShort
                sBase = CStr(IIf(bChanged1, sShortSell1, oIndicator.ShortName))
                sBase &= CStr(IIf(bFullConditionSell1, "", (GetParameters(afParams1, bEnum1, asEnum1, anIndexEnum1, anRemoved1, IsIndicator(sBase))))) & _
                                    CStr(IIf(nAgo1 <> 0, "[" & CStr(nAgo1) & "]", ""))

                If bPredicate Then
                  sBase &= " " & sOperator & " " & CStr(IIf(bChanged2, sShortSell2, oIndicator2.ShortName)) & _
                                  CStr(IIf(bFullConditionSell2, "", (GetParameters(afParams2, bEnum2, asEnum2, anIndexEnum2, anRemoved2, IsIndicator(CStr(IIf(bChanged2, sShortSell2, oIndicator2.ShortName))))))) & _
                                  CStr(IIf(nAgo2 <> 0, "[" & CStr(nAgo2) & "]", ""))
                End If
                If bNormalization Then
                  sBase = "(" & sBase & ") / " & CStr(IIf(bChanged3, sShortSell3, oIndicator3.ShortName)) & _
                                  CStr(IIf(bFullConditionSell3, "", (GetParameters(afParams3, bEnum3, asEnum3, anIndexEnum3, anRemoved3, IsIndicator(CStr(IIf(bChanged3, sShortSell3, oIndicator3.ShortName)))))))
                End If
                sSQL = "INSERT INTO [" & sUniqueID & CStr(IIf(bGA, "_GAGenes", "_NNInputs")) & "] ([Number], [Measurement], [Symbol], [Tolerance], [Signal], [Type]" & _
                        CStr(IIf(bGA, ", [DisabledLong], [DisabledShort], [IterationsLong], [IterationsShort]", "")) & _
                        ") VALUES (" & CStr(nID) & ", '" & _
                        SQLFixup(sBase) & "', '" & SQLFixup(sSymbol) & "', " & _
                        CStr(nTolerance) & ", " & CStr(CInt(nSignal)) & ", " & CStr(CInt(nType)) & _
                        CStr(IIf(bGA, ", False, False, " & CStr(nIterationsShort) & ", " & CStr(0), "")) & ")"
                ' Split inputs are complete here, so the single-row insert below is not run for
                ' them.
                oConn.ExecuteNonQuery(sSQL)
              End If
            ElseIf bIsSystem1 Then
              ' Systems become a single row named by the system's short name plus the old
              ' measurement suffix, e.g. "Sys.Net"; the category is the part before the dot.
              sClassName = CStr(gcolAllSystems.Item(sMeasurementType))
              oSystem = CVotingEngineLib.CreateSystemObject(sClassName)
              sBase = oSystem.ShortName
              nPos = InStrRev(sMeasurement1, ".", , CompareMethod.Binary) - 1
              sCategory = sMeasurement1
              If nPos > 0 Then
                sBase &= "." & Right(sMeasurement1, sMeasurement1.Length - nPos - 1)
                sCategory = Left(sMeasurement1, nPos)
                nType = OSUtility.enuAIMeasurementType.enuSystem
              Else
                nType = OSUtility.enuAIMeasurementType.enuSystem
              End If
              ' For systems, the old bars-ago column becomes the tolerance.
              nTolerance = CInt(dtInputs.Rows(nInput).Item("NumBarsAgo1"))

              'add the parameters to the SystemParams table
              If oSystem.NumParameters > 0 Then
                ' Parameters stored under the category name, in Parameter order. If their count
                ' differs from the system's, the new object's current values are used instead.
                dvParams = New DataView(dtParameters, "Name='" & SQLFixup(sCategory) & "'", "Parameter ASC", _
                                     DataViewRowState.CurrentRows)
                If dvParams.Count <> oSystem.NumParameters Then
                  afParams1 = LoadDefaultParameters(oSystem)
                Else
                  ReDim afParams1(oSystem.NumParameters - 1)
                  For nParam = 0 To oSystem.NumParameters - 1
                    afParams1(nParam) = CSng(dvParams(nParam).Item("Value"))
                  Next nParam
                End If
                ' Every system parameter is written with its index and name under this input's new
                ' number.
                For nParam = 0 To oSystem.NumParameters - 1
                  sSQL = "INSERT INTO [" & sUniqueID & "_SystemParams] ([Number], [Parameter], [ParameterName], [Value]) " & _
                         "VALUES ("
                  sSQL &= CStr(nID) & ", " & CStr(nParam) & ", '" & SQLFixup(oSystem.ParameterName(nParam)) & _
                    "', " & NumericToUS(afParams1(nParam))
                  sSQL &= ")"
                  oConn.ExecuteNonQuery(sSQL)
                Next nParam
              End If
            End If
          End If
          ' Unsplit inputs get one row with signal None.
          If Not bChanged Then
            nSignal = OSUtility.enuAISignalType.enuNone

            sSQL = "INSERT INTO [" & sUniqueID & CStr(IIf(bGA, "_GAGenes", "_NNInputs")) & "] ([Number], [Measurement], [Symbol], [Tolerance], [Signal], [Type]" & _
                    CStr(IIf(bGA, ", [DisabledLong], [DisabledShort], [IterationsLong], [IterationsShort]", "")) & _
                    ") VALUES (" & CStr(nID) & ", '" & _
                    SQLFixup(sBase) & "', '" & SQLFixup(sSymbol) & "', " & _
                    CStr(nTolerance) & ", " & CStr(CInt(nSignal)) & ", " & CStr(CInt(nType)) & _
                    CStr(IIf(bGA, ", False, False, " & CStr(nIterationsLong) & ", " & CStr(0), "")) & ")"
            oConn.ExecuteNonQuery(sSQL)

          End If
        Next nInput
        ' The old tables are dropped only after every input has been written.
        oConn.ExecuteNonQuery("DROP TABLE [" & sUniqueID & "_Measurements]")
        oConn.ExecuteNonQuery("DROP TABLE [" & sUniqueID & "_Parameters]")
        oConn.ExecuteNonQuery("DROP TABLE [" & sUniqueID & CStr(IIf(bGA, "_Chromosome]", "_Inputs]")))
      Finally
        ' Disposed whether the conversion finished, exited early or threw.
        If dtInputs IsNot Nothing Then dtInputs.Dispose()
        If dtMeasurements IsNot Nothing Then dtMeasurements.Dispose()
        If dtParameters IsNot Nothing Then dtParameters.Dispose()
        If dvParams IsNot Nothing Then dvParams.Dispose()
        If dsDR IsNot Nothing Then dsDR.Dispose()
      End Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Current parameter values of a newly created indicator, used when the stored parameter count
  ''' does not match the indicator.
  ''' </summary>
  Private Function LoadDefaultParameters(ByVal oIndicator As EldeLin.CIndicatorBase) As Single()
    Dim i As Integer, afData() As Single

    ReDim afData(oIndicator.NumParameters - 1)
    For i = 0 To oIndicator.NumParameters - 1
      afData(i) = oIndicator.ParameterValue(i)
    Next i

    Return afData

  End Function

  ''' <summary>
  ''' Same for a system: the current values of a newly created system object.
  ''' </summary>
  Private Function LoadDefaultParameters(ByVal oSystem As EldeLin.CSystemBase) As Single()
    Dim i As Integer, afData() As Single

    ReDim afData(oSystem.NumParameters - 1)
    For i = 0 To oSystem.NumParameters - 1
      afData(i) = oSystem.ParameterValue(i)
    Next i

    Return afData

  End Function

  ''' <summary>
  ''' False for the price fields OPEN, CLOSE, HIGH, LOW and VOLUME, in any letter case, and True for
  ''' anything else. GetParameters uses it to force empty parentheses after indicator names.
  ''' </summary>
  Private Function IsIndicator(ByVal sInput As String) As Boolean

    Return (StrComp(sInput, "OPEN", vbTextCompare) <> 0) And _
      (StrComp(sInput, "CLOSE", vbTextCompare) <> 0) And _
      (StrComp(sInput, "HIGH", vbTextCompare) <> 0) And _
      (StrComp(sInput, "LOW", vbTextCompare) <> 0) And _
      (StrComp(sInput, "VOLUME", vbTextCompare) <> 0)
  End Function

  ''' <summary>
  ''' Formats parameters as " (14, 3) " with a space before and after. Indices in anRemovedIndex are
  ''' skipped, and, when bEnum is set, indices listed in anIndexEnum are replaced by the matching
  ''' name from asEnum. With no parameters the result is an empty string, or " () " when
  ''' bForceParenthesis is set. Numbers are formatted by CStr in the current culture.
  ''' </summary>
  Private Function GetParameters(ByVal afParams() As Single, ByVal bEnum As Boolean, ByVal asEnum() As String, ByVal anIndexEnum() As Integer, ByVal anRemovedIndex() As Integer, ByVal bForceParenthesis As Boolean) As String
    Dim i As Integer, j As Integer, bRemove As Boolean, bHasRemoved As Boolean
    Dim sParams As String, sTemp As String

    sParams = ""

    bHasRemoved = (anRemovedIndex IsNot Nothing)

    ' Each parameter is checked against the removed list before formatting.
    For i = 0 To afParams.Length - 1
      bRemove = False
      If bHasRemoved Then
        For j = 0 To anRemovedIndex.Length - 1
          If anRemovedIndex(j) = i Then
            bRemove = True
            Exit For
          End If
        Next j
      End If
      If Not bRemove Then
        sTemp = CStr(afParams(i))
        If bEnum Then
          For j = 0 To anIndexEnum.Length - 1
            If anIndexEnum(j) = i Then
              sTemp = asEnum(j)
              Exit For
            End If
          Next j
        End If
        sParams &= sTemp & ", "
      End If
    Next
    ' Drops the trailing ", " left by the last parameter.
    If sParams.Length > 2 Then sParams = sParams.Substring(0, sParams.Length - 2)
    If sParams.Length > 0 OrElse bForceParenthesis Then
      sParams = " (" & sParams & ") "
    End If
    Return sParams
  End Function

  ''' <summary>
  ''' Stored parameter values for one measurement name, sorted by Parameter. A name with no rows
  ''' gives an empty array, which makes the callers fall back to default parameters when the object
  ''' has any.
  ''' </summary>
  Private Function GetParameterArray(ByVal dtParameters As DataTable, ByVal sName As String) As Single()
    Dim i As Integer, dvParams As DataView, afParams() As Single

    ' The name is escaped with SQLFixup before being quoted in the row filter.
    dvParams = New DataView(dtParameters, "Name='" & OSUtility.modDBUtils.SQLFixup(sName) & "'", "Parameter ASC", DataViewRowState.CurrentRows)
    ReDim afParams(dvParams.Count - 1)

    For i = 0 To dvParams.Count - 1
      afParams(i) = CSng(dvParams(i).Item("Value"))
    Next
    Return afParams
  End Function

  ''' <summary>
  ''' Adds Timeframe (0) and Dynamic (True) columns to the given table if it lacks them. Each column
  ''' is checked separately, so repeated runs change nothing.
  ''' </summary>
  Public Sub ConvertTo2011R3G(ByVal oConn As OSUtility.CADOConnection, ByVal sTable As String)
    ' ****************************************************************************
    'Upgrad tables to 2011R3G format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try

      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "Timeframe") Then
          ' A NOT NULL column is added and then filled, so existing rows get a defined value.
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Timeframe] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Timeframe] = 0")
        End If
        If Not oConn.FieldExists(sTable, "Dynamic") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Dynamic] BIT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Dynamic] = True")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the long and short target-date columns to the data table, filled from each row's Date. It
  ''' also adds a Uniqueness column to both rules tables, filled with 100. Columns that already
  ''' exist are left alone.
  ''' </summary>
  Public Sub ConvertTo2016R3G(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2016R3G format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_Data"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "TargetDateLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [TargetDateLong] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [TargetDateLong] = [Date]")
        End If
        If Not oConn.FieldExists(sTable, "TargetDateShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [TargetDateShort] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [TargetDateShort] = [Date]")
        End If
      End If
      sTable = sUniqueID & "_Rules-L"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "Uniqueness") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Uniqueness] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Uniqueness] = 100")
        End If
      End If
      sTable = sUniqueID & "_Rules-S"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "Uniqueness") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Uniqueness] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Uniqueness] = 100")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds FilterLong and FilterShort to the data table, set True on every existing row. A missing
  ''' table or column that already exists is skipped.
  ''' </summary>
  Public Sub ConvertTo2016R3H(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2016R3H format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_Data"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "FilterLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FilterLong] BIT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FilterLong] = True")
        End If
        If Not oConn.FieldExists(sTable, "FilterShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FilterShort] BIT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FilterShort] = True")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the Req column to the gene table, set False on existing rows, so upgraded genes are not
  ''' marked required.
  ''' </summary>
  Public Sub ConvertTo2016R3I(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2016R3I format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try
      sTable = sUniqueID & "_GAGenes"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "Req") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Req] BIT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Req] = False")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds StartDate to each rules table that already has Date but not StartDate, filled with a
  ''' fixed constant date. The test on both columns keeps a rerun from adding it again.
  ''' </summary>
  Public Sub ConvertTo2016R3I2(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2016R3I02 format
    'Real format date based column was introduced in R3I for the Rules tables, so the null column creation would fail (already existing)
    'R3I02 introduced the StartDate column so null column creation would fail again (already existing)
    'In this one we remove the date based column and push the date of the Bar 1 for all rows.
    ' ****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_Rules-L"
      If oConn.TableExists(sTable) AndAlso oConn.FieldExists(sTable, "Date") AndAlso Not oConn.FieldExists(sTable, "StartDate") Then
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StartDate] DATE NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StartDate] = #" & modDBUtils.DateFormatToUS(#1/2/1970#) & "#")
      End If
      sTable = sUniqueID & "_Rules-S"
      If oConn.TableExists(sTable) AndAlso oConn.FieldExists(sTable, "Date") AndAlso Not oConn.FieldExists(sTable, "StartDate") Then
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StartDate] DATE NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StartDate] = #" & modDBUtils.DateFormatToUS(#1/2/1970#) & "#")
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the frequency-domain columns to the gene table: FrequencyDomain False, FDFormula empty,
  ''' and FDParent set to the row's own Number. Each gene thus starts as its own parent with no
  ''' formula.
  ''' </summary>
  Public Sub ConvertTo2016R3J(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2016R3J format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_GAGenes"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "FrequencyDomain") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FrequencyDomain] BIT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FrequencyDomain] = False")
        End If
        If Not oConn.FieldExists(sTable, "FDFormula") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FDFormula] TEXT(255) NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FDFormula] = ''")
        End If
        If Not oConn.FieldExists(sTable, "FDParent") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FDParent] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FDParent] = [Number]")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the fitness-change and standard-deviation columns for both sides, set to 0. With
  ''' DeltaFitness 0, InitInputs stores a normalised value of 0.
  ''' </summary>
  Public Sub ConvertTo2019R2E(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrade tables to 2019R2E format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try

      Dim sTable As String = sUniqueID & "_GAGenes"

      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "DeltaFitnessLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaFitnessLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaFitnessLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "DeltaFitnessShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaFitnessShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaFitnessShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevShort] = 0")
        End If

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the used and removed counters for both sides to the gene table, set to 0.
  ''' </summary>
  Public Sub ConvertTo2019R2H(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2019R2H format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try

      Dim sTable As String = sUniqueID & "_GAGenes"

      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "UsedLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [UsedLong] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [UsedLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "UsedShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [UsedShort] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [UsedShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "RemovedLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [RemovedLong] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [RemovedLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "RemovedShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [RemovedShort] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [RemovedShort] = 0")
        End If

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the PPT and HR change and deviation columns for both sides, set to 0; each column is
  ''' checked on its own.
  ''' </summary>
  Public Sub ConvertTo2019R2I(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2019R2I format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try

      Dim sTable As String = sUniqueID & "_GAGenes"

      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "DeltaPPTLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaPPTLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaPPTLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "DeltaPPTShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaPPTShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaPPTShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "DeltaHRLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaHRLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaHRLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "DeltaHRShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaHRShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaHRShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StdevPPTLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StdevPPTLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StdevPPTLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevPPTShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevPPTShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevPPTShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevHRLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevHRLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevHRLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevHRShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevHRShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevHRShort] = 0")
        End If

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds the EC change and deviation columns for both sides, set to 0.
  ''' </summary>
  Public Sub ConvertTo2019R2J(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2019R2J format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty

    Try

      Dim sTable As String = sUniqueID & "_GAGenes"

      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "DeltaECLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaECLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaECLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "DeltaECShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DeltaECShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DeltaECShort] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StdevECLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StdevECLong] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StdevECLong] = 0")
        End If
        If Not oConn.FieldExists(sTable, "StDevECShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StDevECShort] FLOAT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StDevECShort] = 0")
        End If

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds FilterIndexLong and FilterIndexShort to the data table, set to 0.
  ''' </summary>
  Public Sub ConvertTo2019R2K(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2019R2K format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_Data"
      If oConn.TableExists(sTable) Then
        If Not oConn.FieldExists(sTable, "FilterIndexLong") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FilterIndexLong] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FilterIndexLong] = 0")

        End If
        If Not oConn.FieldExists(sTable, "FilterIndexShort") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [FilterIndexShort] INT NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [FilterIndexShort] = 0")
        End If
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Only PreserveGeneLong is tested, but both preserve columns are added and set to 0 (False)
  ''' together.
  ''' </summary>
  Public Sub ConvertTo2019R2P(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    'Upgrad tables to 2019R2P format
    '****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      sTable = sUniqueID & "_GAGenes"
      If oConn.TableExists(sTable) AndAlso Not oConn.FieldExists(sTable, "PreserveGeneLong") Then
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [PreserveGeneLong] BIT NOT NULL")
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [PreserveGeneShort] BIT NOT NULL")
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [PreserveGeneLong] = 0")
        oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [PreserveGeneShort] = 0")
      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Adds Date, and StartDate for the rules tables, to the block's rules, info, grid, stats and
  ''' disabled-gene tables, all set to the date the strategy was last mined. It then makes each
  ''' table's primary key the old key plus Date. The mined date comes from the Samples/EndDate entry
  ''' of the block's own settings table, with a fixed constant date if there is none. Tables that
  ''' are missing are skipped, so the method can be rerun.
  ''' </summary>
  Public Sub ConvertTo2020R2Q(ByVal oConn As OSUtility.CADOConnection, ByVal sUniqueID As String)
    ' ****************************************************************************
    '   Date fields were missing to associate a table with a Date, meaning that for Live trading
    '   or Periodic retraining ran into EOF when it tried to get the AI conditions for a given date.
    '   Date fields are added and the value will be set to when the strategy was last mined (saved).
    '   For 2020x versions, StartDate is added which identifies the bar one date used in the strategy to help with features.
    ' ****************************************************************************
    Dim sNativeInfo As String = String.Empty
    Dim sTable As String

    Try

      Dim dMinedDate As Date = #1/2/1970#
      ' The Using block closes the reader before any table is altered.
      Using rs As Common.DbDataReader = oConn.GetDataReader("SELECT DataDate FROM [" & sUniqueID & "] WHERE [Section]='Samples' AND [Item]='EndDate'")
        If rs.Read() Then dMinedDate = CDate(rs.Item("DataDate"))
      End Using

      'Get a random table just to get primary keys on it
      Dim values() As Object
      Dim dt As DataTable
      Dim pk As String

      sTable = sUniqueID & "_Rules-L"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If
        If Not oConn.FieldExists(sTable, "StartDate") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StartDate] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StartDate] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' The restriction array is catalog, schema, table name, so the schema lookup returns only
        ' this table's key columns.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        ' The schema returns one row per key column, so 2 rows means the two-column key is already
        ' there. Otherwise the old key, if any, is dropped by name and the new key is added.
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was ID (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_RuleID PRIMARY KEY ([ID], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Rules-S"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If
        If Not oConn.FieldExists(sTable, "StartDate") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [StartDate] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [StartDate] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' Same key check and rebuild for the short rules table.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was ID (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_RuleID PRIMARY KEY ([ID], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Info-L"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' Info tables get no StartDate; their key becomes Iteration plus Date.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was Iteration (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Info PRIMARY KEY ([Iteration], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Info-S"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was Iteration (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Info PRIMARY KEY ([Iteration], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Grid-L"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' Grid tables are keyed by ID plus Date.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was ID (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Info PRIMARY KEY ([ID], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Grid-S"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          'For this table, the PK was ID (now Date)
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Info PRIMARY KEY ([ID], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Stats-L"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' Stats tables are keyed by Gene plus Date, so one gene can have a row per date.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Stats PRIMARY KEY ([Gene], [Date])")
        End If

      End If

      sTable = sUniqueID & "_Stats-S"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_Stats PRIMARY KEY ([Gene], [Date])")
        End If

      End If

      sTable = sUniqueID & "_DisabledGenes-L"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        ' Disabled-gene tables are keyed by Gene plus Date, matching the per-date lookup a dynamic
        ' GA makes in DisabledGenesStatement.
        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_DisabledGenes PRIMARY KEY ([Gene], [Date])")
        End If

      End If

      sTable = sUniqueID & "_DisabledGenes-S"
      If oConn.TableExists(sTable) Then

        If Not oConn.FieldExists(sTable, "Date") Then
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Date] DATE NOT NULL")
          oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Date] = #" & modDBUtils.DateFormatToUS(dMinedDate) & "#")
        End If

        values = New Object() {Nothing, Nothing, sTable}
        dt = oConn.GetSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, Nothing, values)
        If dt.Rows.Count <> 2 Then
          If dt.Rows.Count > 0 Then
            pk = CStr(dt.Rows(0).Item("PK_NAME"))
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP CONSTRAINT [" & pk & "]")
          End If
          oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD CONSTRAINT PK_DisabledGenes PRIMARY KEY ([Gene], [Date])")
        End If

      End If

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

#End Region

End Module
