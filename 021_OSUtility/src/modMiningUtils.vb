' Defines the records that describe the inputs of an AI block, plus helpers that read lists of
' them. Each TypeInput carries its side (nSignal), its kind (nType), its data source, its binning
' and the per-side statistics of a genetic run. The module functions scan a 1-based Collection of
' boxed TypeInput values, or an array whose slot 0 is skipped. They build arrays indexed like the
' collection, count one side's inputs, test for a kind of input, or turn an input number into a
' position among one side's inputs. The side rule they share: an input is on the long side unless
' it is enuShort, and on the short side unless it is enuLong.
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The side an AI input speaks for.
''' </summary>
Public Enum enuAISignalType
   ''' <summary>
   ''' Sides are decided by exclusion, so enuNone and enuBoth are both counted for long and for
   ''' short; only enuLong and enuShort are one-sided.
   ''' </summary>
   enuNone = 0
   enuLong
   enuShort
   enuBoth
End Enum

''' <summary>
''' What an AI input measures; filters only gate the others.
''' </summary>
Public Enum enuAIMeasurementType
   ''' <summary>
   ''' Members number from 0 in declaration order, so inserting one renumbers all that follow.
   ''' HasFilterInput looks for enuFilter and HasSymbolInput for enuSymbol or enuGroup. The first
   ''' TypeInput constructor always sets enuSystem.
   ''' </summary>
   enuMeasurement = 0
   enuFilter
   enuSystem
   enuSymbol
   enuBoolean
   enuGroup
   enuCustomPrice
   enuExternalCustomPrice
   enuDynamicComb
   enuDynamicLimitOrder
   enuDynamicStopLoss
   enuFrequency
End Enum

''' <summary>
''' The kind of AI block an input list belongs to: it decides which columns the input tables hold
''' (condition, GA gene statistics or binning).
''' </summary>
Public Enum enuAIType
   eConditionalLearning = 0
   eGeneticAlgorithm
   eNeuralNet
End Enum

''' <summary>
''' How a neural-net input is cut into bins: by equal numbers of samples, by equal widths between
''' a minimum and a maximum, or at the boundaries the user lists.
''' </summary>
Public Enum enuBinningMethod
   enuSamples = 0
   enuSize
   enuCustom
End Enum

''' <summary>
''' The binning of one neural-net input.
''' </summary>
Public Structure TypeBinSettings
   Public nBinningMethod As enuBinningMethod
   Public nNumBinsSamples As Integer
   Public fMinBin As Single
   Public fMaxBin As Single
   Public nNumBinsSize As Integer
   Public sCustomBoundaries As String

   ''' <summary>
   ''' The defaults of a new input: ten bins of equal samples.
   ''' </summary>
   Public Sub Initialize()
      ' A default TypeBinSettings already has enuSamples (value 0), but its bin counts are zero
      ' and its boundary string is Nothing. These assignments give usable counts and an empty
      ' string.
      nBinningMethod = enuBinningMethod.enuSamples
      nNumBinsSamples = 10
      fMinBin = 0
      fMaxBin = 0
      nNumBinsSize = 10
      sCustomBoundaries = ""
   End Sub
End Structure

''' <summary>
''' One input of an AI probe: its number, side, kind, the formula or system it reads and the
''' symbol and timeframe it reads them on.
''' </summary>
Public Structure TypeInput
   ''' <summary>
   ''' TypeInput is a value type: reading one out of a Collection yields a copy, so changing the
   ''' copy leaves the stored input unchanged. GetInputIndex compares nNumber with the number it is
   ''' asked for and relies on inputs being ordered by it.
   ''' </summary>
   Public nNumber As Integer
   ''' <summary>
   ''' Decides which side's counts and positions include the input, under the exclusion rule of
   ''' enuAISignalType.
   ''' </summary>
   Public nSignal As enuAISignalType
   Public nType As enuAIMeasurementType
   ''' <summary>
   ''' Copied per input by GetRequiredGenes.
   ''' </summary>
   Public bRequired As Boolean
   Public bDynamic As Boolean
   Public bFrequencyDomain As Boolean
   ''' <summary>
   ''' Copied per input by GetFrequencyDomains.
   ''' </summary>
   Public nFrequencyDomain As Integer
   Public sFrequencyDomain As String
   Public sFormula As String
   ''' <summary>
   ''' Left Nothing by the constructor that takes no system object.
   ''' </summary>
   Public oSystem As Object
   ''' <summary>
   ''' Set to 0 by the constructor without a system object, which has no tolerance parameter.
   ''' </summary>
   Public nTolerance As Integer
   Public sSymbol As String
   Public nTimeframe As Integer
   Public sCondition As String
   ' What the genetic algorithm learnt about the input, per side: runs it took part in, rules
   ' that used it and rules it was removed from, the mean change that removing it made to the
   ' fitness, profit per trade, hit rate and equity curve with their deviations, and whether it
   ' is switched off.
   Public nIterationsLong As Integer
   Public nIterationsShort As Integer
   Public nUsedLong As Integer
   Public nUsedShort As Integer
   Public nRemovedLong As Integer
   Public nRemovedShort As Integer
   Public dDeltaFitnessLong As Double
   Public dDeltaFitnessShort As Double
   Public dDFStDevLong As Double
   Public dDFStDevShort As Double
   Public dDeltaPPTLong As Double
   Public dDeltaPPTShort As Double
   Public dStDevPPTLong As Double
   Public dStDevPPTShort As Double
   Public dDeltaHRLong As Double
   Public dDeltaHRShort As Double
   Public dStDevHRLong As Double
   Public dStDevHRShort As Double
   Public dDeltaECLong As Double
   Public dDeltaECShort As Double
   Public dStDevECLong As Double
   Public dStDevECShort As Double
   Public dCVLong As Double
   Public dCVShort As Double
   Public bDisabledLong As Boolean
   Public bDisabledShort As Boolean
   Public tBinSettings As TypeBinSettings
   ' Which measurement of a system input is read, whether the GA keeps the gene per side, and
   ' boolean data given with the input instead of a script to run.
   Public nIndexSystemMeas As Integer
   Public bPreserveLong As Boolean
   Public bPreserveShort As Boolean
   ''' <summary>
   ''' Neither constructor assigns abUserData, so it stays Nothing until set directly.
   ''' </summary>
   Public abUserData() As Boolean

   ''' <summary>
   ''' A system (or indicator measurement) input: oSystem is read at its measurement
   ''' nIndexSystemMeas.
   ''' </summary>
   Public Sub New(ByVal nNumber As Integer, ByVal sFormula As String, ByVal sCondition As String, _
                  ByVal oSystem As Object, ByVal nIndexSystemMeas As Integer, ByVal sSymbol As String, _
                  ByVal nTimeframe As Integer, ByVal bDynamic As Boolean, ByVal nTolerance As Integer, _
                  ByVal nSignal As enuAISignalType, ByVal bRequired As Boolean, ByVal bFrequencyDomain As Boolean, _
                  ByVal sFrequencyDomain As String, ByVal nFrequencyDomain As Integer, _
                  ByVal bDisabledLong As Boolean, ByVal bDisabledShort As Boolean, _
                  ByVal bPreserveLong As Boolean, ByVal bPreserveShort As Boolean, _
                  ByVal nIterationsLong As Integer, ByVal nIterationsShort As Integer, _
                  ByVal nUsedLong As Integer, ByVal nUsedShort As Integer, _
                  ByVal nRemovedLong As Integer, ByVal nRemovedShort As Integer, _
                  ByVal dDeltaFitnessLong As Double, ByVal dDeltaFitnessShort As Double, _
                  ByVal dDeltaPPTLong As Double, ByVal dDeltaPPTShort As Double, _
                  ByVal dDeltaHRLong As Double, ByVal dDeltaHRShort As Double, _
                  ByVal dDeltaECLong As Double, ByVal dDeltaECShort As Double, _
                  ByVal dDFStDevLong As Double, ByVal dDFStDevShort As Double, _
                  ByVal dStDevPPTLong As Double, ByVal dStDevPPTShort As Double, _
                  ByVal dStDevHRLong As Double, ByVal dStDevHRShort As Double, _
                  ByVal dStDevECLong As Double, ByVal dStDevECShort As Double, _
                  ByVal dCVLong As Double, ByVal dCVShort As Double, _
                  ByVal tBinSettings As TypeBinSettings)
      ' Parameters come in a different order from the fields: the delta values for fitness, PPT,
      ' HR and EC come first, then all their deviations, then dCV. Positional callers must follow
      ' the parameter list, not the field list.
      Me.nNumber = nNumber
      Me.sFormula = sFormula
      Me.sCondition = sCondition
      Me.oSystem = oSystem
      Me.nIndexSystemMeas = nIndexSystemMeas
      Me.sSymbol = sSymbol
      Me.nTimeframe = nTimeframe
      Me.bDynamic = bDynamic
      Me.nTolerance = nTolerance
      Me.nSignal = nSignal
      ' The kind is fixed here whatever the caller passes elsewhere; the formula constructor
      ' overwrites it afterwards.
      Me.nType = enuAIMeasurementType.enuSystem
      Me.bRequired = bRequired
      Me.bFrequencyDomain = bFrequencyDomain
      Me.sFrequencyDomain = sFrequencyDomain
      Me.nFrequencyDomain = nFrequencyDomain
      Me.bDisabledLong = bDisabledLong
      Me.bDisabledShort = bDisabledShort
      Me.bPreserveLong = bPreserveLong
      Me.bPreserveShort = bPreserveShort
      Me.nIterationsLong = nIterationsLong
      Me.nIterationsShort = nIterationsShort
      Me.nUsedLong = nUsedLong
      Me.nUsedShort = nUsedShort
      Me.nRemovedLong = nRemovedLong
      Me.nRemovedShort = nRemovedShort
      Me.dDeltaFitnessLong = dDeltaFitnessLong
      Me.dDeltaFitnessShort = dDeltaFitnessShort
      Me.dDeltaPPTLong = dDeltaPPTLong
      Me.dDeltaPPTShort = dDeltaPPTShort
      Me.dDeltaHRLong = dDeltaHRLong
      Me.dDeltaHRShort = dDeltaHRShort
      Me.dDeltaECLong = dDeltaECLong
      Me.dDeltaECShort = dDeltaECShort
      Me.dDFStDevLong = dDFStDevLong
      Me.dDFStDevShort = dDFStDevShort
      Me.dStDevPPTLong = dStDevPPTLong
      Me.dStDevPPTShort = dStDevPPTShort
      Me.dStDevHRLong = dStDevHRLong
      Me.dStDevHRShort = dStDevHRShort
      Me.dStDevECLong = dStDevECLong
      Me.dStDevECShort = dStDevECShort
      Me.dCVLong = dCVLong
      Me.dCVShort = dCVShort
      ' TypeBinSettings is a structure, so the input receives its own copy of the bin settings.
      Me.tBinSettings = tBinSettings
   End Sub

   ''' <summary>
   ''' An input of kind nType read from its formula (no system object).
   ''' </summary>
   Public Sub New(ByVal nNumber As Integer, ByVal sFormula As String, ByVal sCondition As String, _
                  ByVal sSymbol As String, ByVal nTimeframe As Integer, ByVal bDynamic As Boolean, _
                  ByVal nSignal As enuAISignalType, ByVal nType As enuAIMeasurementType, ByVal bRequired As Boolean, _
                  ByVal bFrequencyDomain As Boolean, ByVal sFrequencyDomain As String, ByVal nFrequencyDomain As Integer, _
                  ByVal bDisabledLong As Boolean, ByVal bDisabledShort As Boolean, _
                  ByVal bPreserveLong As Boolean, ByVal bPreserveShort As Boolean, _
                  ByVal nIterationsLong As Integer, ByVal nIterationsShort As Integer, _
                  ByVal nUsedLong As Integer, ByVal nUsedShort As Integer, _
                  ByVal nRemovedLong As Integer, ByVal nRemovedShort As Integer, _
                  ByVal dDeltaFitnessLong As Double, ByVal dDeltaFitnessShort As Double, _
                  ByVal dDeltaPPTLong As Double, ByVal dDeltaPPTShort As Double, _
                  ByVal dDeltaHRLong As Double, ByVal dDeltaHRShort As Double, _
                  ByVal dDeltaECLong As Double, ByVal dDeltaECShort As Double, _
                  ByVal dDFStDevLong As Double, ByVal dDFStDevShort As Double, _
                  ByVal dStDevPPTLong As Double, ByVal dStDevPPTShort As Double, _
                  ByVal dStDevHRLong As Double, ByVal dStDevHRShort As Double, _
                  ByVal dStDevECLong As Double, ByVal dStDevECShort As Double, _
                  ByVal dCVLong As Double, ByVal dCVShort As Double, _
                  ByVal tBinSettings As TypeBinSettings)
      ' The system input's set-up with no system object, then the input's own kind.
      Me.New(nNumber, sFormula, sCondition, Nothing, 0, sSymbol, nTimeframe, bDynamic, 0, nSignal, bRequired, _
             bFrequencyDomain, sFrequencyDomain, nFrequencyDomain, bDisabledLong, bDisabledShort, bPreserveLong, bPreserveShort, _
             nIterationsLong, nIterationsShort, nUsedLong, nUsedShort, nRemovedLong, nRemovedShort, _
             dDeltaFitnessLong, dDeltaFitnessShort, dDeltaPPTLong, dDeltaPPTShort, dDeltaHRLong, dDeltaHRShort, _
             dDeltaECLong, dDeltaECShort, dDFStDevLong, dDFStDevShort, dStDevPPTLong, dStDevPPTShort, _
             dStDevHRLong, dStDevHRShort, dStDevECLong, dStDevECShort, dCVLong, dCVShort, tBinSettings)
      Me.nType = nType
   End Sub
End Structure

Public Module modMiningUtils

   ''' <summary>
   ''' The array fields start as Nothing when the structure is created and must be ReDimmed before
   ''' use; dAverage and dStandardDeviation are single values kept alongside them.
   ''' </summary>
   Public Structure tVariableStatistics
      Public afAvg() As Single
      Public afMedian() As Single
      Public afMin() As Single
      Public afMax() As Single
      Public afStDev() As Single
      Public afBinHigh() As Single
      Public afBinLow() As Single
      Public afQuartileUp() As Single
      Public afQuartileDown() As Single
      Public anSamples() As Integer
      Public dAverage As Double
      Public dStandardDeviation As Double
   End Structure

   ''' <summary>
   ''' Converts an input number into a count of the inputs on one side (bLong True for long, False
   ''' for short). It counts the side's inputs whose nNumber does not exceed nIndex. It stops at the
   ''' first input whose nNumber reaches nIndex, so inputs must be ordered by nNumber. The input
   ''' numbered nIndex is included when it is on the side; when it is off the side, only the inputs
   ''' before it count.
   ''' </summary>
   Public Function GetInputIndex(atInputs() As TypeInput,
                                 nIndex As Integer,
                                 bLong As Boolean) As Integer
      '-------------------------------------------------------------------
      'Purpose  : Takes as input the Array of Inputs, the Index and the Long/Short
      '           indication and returns the InputIndex
      '
      'Returns  : InputIndex
      'Parameters  : Array of Inputs, Index, True/False for Long/Short
      'Created  : 05/02/2008
      '-------------------------------------------------------------------
      Dim i As Integer
      Dim nCnt As Integer
      Dim sNativeError As String = String.Empty

      Try
         ' Slot 0 is skipped. If the scan ends without reaching nIndex, or the array has nothing
         ' past slot 0, no value is assigned and the result is 0.
         For i = 1 To atInputs.Length - 1
            ' IIf evaluates both comparisons and returns the chosen one as an Object converted to
            ' Boolean. Example: numbers 1 to 4 on sides Long, Short, Both, Long, with bLong True
            ' and nIndex 3. Input 1 counts (1), input 2 is skipped as short, and input 3 counts
            ' (2) and reaches nIndex, giving 2. With nIndex 2, the scan stops at the short input 2
            ' and gives 1.
            If IIf(bLong, atInputs(i).nSignal <> enuAISignalType.enuShort, atInputs(i).nSignal <> enuAISignalType.enuLong) Then
               ' An on-side input already past nIndex stops the scan before it is counted.
               If atInputs(i).nNumber > nIndex Then
                  GetInputIndex = nCnt
                  Exit Function
               End If
               nCnt += 1
            End If
            ' Off-side inputs can also end the scan, without being counted.
            If (atInputs(i).nNumber >= nIndex) Then
               GetInputIndex = nCnt
               Exit Function
            End If
         Next i

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Copies each input's bRequired into an array aligned with the collection. ReDim to Count
   ''' creates Count + 1 slots, slot i holds item i and slot 0 stays False. An empty collection
   ''' gives a one-slot array.
   ''' </summary>
   Public Function GetRequiredGenes(colInputs As Collection) As Boolean()
      '-------------------------------------------------------------------
      'Purpose  :
      '
      'Returns  :
      'Parameters  :
      '
      'OUTPUT     :
      'REVISED    :
      'Created  : 24/02/2009
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim i As Integer
         Dim typInput As TypeInput
         Dim abRequired() As Boolean

         ReDim abRequired(colInputs.Count)

         For i = 1 To colInputs.Count
            ' The Collection item is a boxed TypeInput; assigning it unboxes a copy, so nothing
            ' done to typInput reaches the collection.
            typInput = colInputs(i)
            abRequired(i) = typInput.bRequired
         Next i

         GetRequiredGenes = abRequired

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Same layout as GetRequiredGenes, for nFrequencyDomain: slot i holds item i and slot 0 is left
   ''' at 0.
   ''' </summary>
   Public Function GetFrequencyDomains(colInputs As Collection) As Integer()
      '-------------------------------------------------------------------
      'Purpose  :
      '
      'Returns  :
      'Parameters  :
      '
      'OUTPUT     :
      'REVISED    :
      'Created  : 24/02/2009
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim i As Integer
         Dim typInput As TypeInput
         Dim anFrequencies() As Integer

         ReDim anFrequencies(colInputs.Count)

         For i = 1 To colInputs.Count
            typInput = colInputs(i)
            anFrequencies(i) = typInput.nFrequencyDomain
         Next i

         GetFrequencyDomains = anFrequencies

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Counts the inputs on the requested side, meaning every input whose nSignal is not the
   ''' opposite one-sided value. Example: signals Long, Short, Both and None give 3 for long and 3
   ''' for short.
   ''' </summary>
   Public Function CountInputs(colInputs As Collection,
                               bLong As Boolean) As Integer
      '-------------------------------------------------------------------
      'Purpose    : Count number of Inputs
      '
      'INPUT      : Inputs Collection, Boolean Long
      'OUTPUT     :
      'REVISED    : 25/04/2008
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty
      Dim i, nCnt As Integer

      Try
         For i = 1 To colInputs.Count
            With CType(colInputs(i), TypeInput)
               ' The enum is compared with the Integer that CInt makes of the IIf result. Only the
               ' opposite side is excluded, matching the rule in GetInputIndex.
               If .nSignal <> CInt(IIf(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong)) Then
                  nCnt += 1
               End If
            End With
         Next i
         CountInputs = nCnt

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' Collects nSignal per input in the same Count + 1 layout; slot 0 keeps 0, which is enuNone.
   ''' </summary>
   Public Function GetSignalTypes(colInputs As Collection) As enuAISignalType()
      '-------------------------------------------------------------------
      'Purpose  :
      '
      'Returns  :
      'Parameters  :
      '
      'OUTPUT     :
      'REVISED    :
      'Created  : 24/02/2009
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim i As Integer
         Dim typInput As TypeInput
         Dim atSignals() As enuAISignalType

         ReDim atSignals(colInputs.Count)

         For i = 1 To colInputs.Count
            typInput = colInputs(i)
            atSignals(i) = typInput.nSignal
         Next i

         GetSignalTypes = atSignals

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' True as soon as any input is of kind enuSymbol or enuGroup, so both kinds count here. An
   ''' empty collection gives False.
   ''' </summary>
   Public Function HasSymbolInput(colInputs As Collection) As Boolean
      '-------------------------------------------------------------------
      'Purpose  :
      '
      'Returns  :
      'Parameters  :
      '
      'OUTPUT     :
      'REVISED    :
      'Created  : 24/02/2009
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim i As Integer
         Dim typInput As TypeInput

         For i = 1 To colInputs.Count
            typInput = colInputs(i)
            With typInput
               If .nType = enuAIMeasurementType.enuSymbol Then
                  HasSymbolInput = True
                  Exit Function
               ElseIf .nType = enuAIMeasurementType.enuGroup Then
                  HasSymbolInput = True
                  Exit Function
               End If
            End With
         Next i

         HasSymbolInput = False

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   ''' <summary>
   ''' True when at least one input is of kind enuFilter; the scan returns at the first one. An
   ''' empty collection gives False.
   ''' </summary>
   Public Function HasFilterInput(colInputs As Collection) As Boolean
      '-------------------------------------------------------------------
      'Purpose  :
      '
      'Returns  :
      'Parameters  :
      '
      'OUTPUT     :
      'REVISED    :
      'Created  : 24/02/2009
      '-------------------------------------------------------------------
      Dim sNativeError As String = String.Empty

      Try
         Dim nInput As Integer

         For nInput = 1 To colInputs.Count
            If CType(colInputs(nInput), TypeInput).nType = enuAIMeasurementType.enuFilter Then
               HasFilterInput = True
               Return HasFilterInput
            End If
         Next nInput
         HasFilterInput = False

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
         LogError(ex, Err.Number, Err.Description, _
                  ex.StackTrace & vbCrLf & vbCrLf & _
                  "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
      End Try

   End Function

   Public Sub LogBadInput(sInputFormula As String,
                          sInputSymbol As String,
                          oDP As CNSDPBase,
                          sStrategy As String,
                          sMethodName As String,
                          sMessage As String)
      Dim sFullMessage As String = String.Empty

   End Sub

End Module
