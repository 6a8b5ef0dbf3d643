' Holds the callback signatures, option enums and run settings of CNeuralNetwork, with each
' setting kept in a private m-prefixed field of the class that other members can read or write
' directly. Every getter, SetCertainty and Quit put their work inside a Try whose Catch runs only
' when modOTError.FilterNativeException accepts the exception. The filter gets
' Marshal.GetExceptionPointers() while the stack is still intact. An accepted exception is logged
' through modOTError.LogError and swallowed, and any other exception reaches the caller. Setters
' assign their value with no guard and no validation.
Imports System.Runtime.InteropServices
Imports EldeLin

Partial Public Class CNeuralNetwork
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' The callback receives the current record index and a Single array of certainty values.
    ''' Because arrays are reference types, a handler that changes the array's elements changes the
    ''' array the caller holds.
    ''' </summary>
    Public Delegate Sub BTRunEventHandler(ByVal lCurrentRecord As Integer, ByVal afCertainty() As Single)
    ''' <summary>
    ''' Carries two independent message strings, and the handler decides how to combine or show
    ''' them.
    ''' </summary>
    Public Delegate Sub MessageEventHandler(ByVal sMessage1 As String, ByVal sMessage2 As String)
    ''' <summary>
    ''' Reports progress as a record index only, with no certainty data, unlike BTRunEventHandler.
    ''' </summary>
    Public Delegate Sub OTRunEventHandler(ByVal lCurrentRecord As Integer)

    ''' <summary>
    ''' Stored through the DynamicStep property. The members run in increasing period length from
    ''' daily (0) to biyearly (5), and each has an explicit Integer value, so a cast integer always
    ''' maps to the same member.
    ''' </summary>
    Public Enum enuDynamicStepType As Integer
        enuDaily = 0
        enuWeekly = 1
        enuMonthly = 2
        enuQuarterly = 3
        enuYearly = 4
        enuBiyearly = 5
    End Enum

    ''' <summary>
    ''' The three network kinds have fixed numbers 0 to 2. An Integer outside that range can still
    ''' be cast to this type, and the cast does not throw.
    ''' </summary>
    Public Enum enuNetworkType As Integer
        enuSymbol = 0
        enuDate = 1
        enuIndividual = 2
    End Enum

    ''' <summary>
    ''' Stored through RescaleMethod. enuNone is 0, so an uninitialised value of this type means no
    ''' rescaling.
    ''' </summary>
    Public Enum enuRescaleMethod As Integer
        enuNone = 0
        enuLinear = 1
        enuZScore = 2
    End Enum

    ''' <summary>
    ''' The target kinds are numbered 0 to 13 with no gaps. Any code that indexes an array or a
    ''' Select Case by these values depends on the numbering staying the same.
    ''' </summary>
    Public Enum enuTargetType As Integer
        enuProfit = 0
        enuAPR = 1
        enuDirection = 2
        enuSignalToNoise = 3
        enuExcursion = 4
        enuWildersRisk = 5
        enuOmniLanguageFormula = 6
        enuRange = 7
        enuNetRange = 8
        enuRangeSignChanges = 9
        enuDirectionChanges = 10
        enuHurstExponent = 11
        enuTickProfit = 12
        enuPositiveTickProfit = 13
    End Enum

    ''' <summary>
    ''' Stored through TrainFor. enuBoth is 0, so it is the value an unset enuTrainFor variable
    ''' holds.
    ''' </summary>
    Public Enum enuTrainFor As Integer
        enuBoth = 0
        enuLong = 1
        enuShort = 2
    End Enum

    ''' <summary>
    ''' Only two transfer functions exist here: hyperbolic tangent (0) and sigmoid (1).
    ''' </summary>
    Public Enum enuTransferFunction As Integer
        enuHyperbolicTangent = 0
        enuSigmoid = 1
    End Enum


    ''' <summary>
    ''' Records the last epoch together with the training, validation and generalization certainty
    ''' arrays in one call. The arrays are stored by reference, not copied, so later changes the
    ''' caller makes to them show through this object.
    ''' </summary>
    Public Sub SetCertainty(ByVal nLastEpoch As Integer, ByVal afCertainty() As Single, ByVal afCertaintyVal() As Single, ByVal afCertaintyGen() As Single)

        ' The filter below receives this string, and whatever text it holds afterwards is added to
        ' the logged stack trace.
        Dim sNativeInfo As String = String.Empty

        ' The Try only covers field assignments, so it exists to keep the same error-logging
        ' pattern as the other members.
        Try
            mnLastEpoch = nLastEpoch
            mafCertainty = afCertainty
            mafCertaintyValidation = afCertaintyVal
            mafCertaintyGeneralization = afCertaintyGen
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Inside a VB Catch block, Err is filled from ex, so Err.Number and Err.Description
            ' describe the same exception. The native details are appended after the managed stack
            ' trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Property Adaptive() As Boolean
        Get
            '*****************************************************
            'DESCRIPTION: For Generic Neural Nets, puts the network into an adaptive run mode
            '*****************************************************

            Dim sNativeInfo As String = String.Empty

            ' If the filter accepts an exception here, the getter returns False, because the
            ' property's return variable was never assigned.
            Try
                Adaptive = mbAdaptive
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            '*****************************************************
            'DESCRIPTION: For Generic Neural Nets, puts the network into an adaptive run mode
            '*****************************************************

            mbAdaptive = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Momentum is stored exactly as given. The setter does not limit it to any range, so
    ''' out-of-range values go unchecked.
    ''' </summary>
    Public Property Momentum() As Single
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' The getter returns the stored field unchanged, and 0 if the filter swallows an
                ' exception before the assignment.
                Momentum = mfMomentum
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)

            mfMomentum = fValue
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any Single, including negative numbers, zero and NaN.
    ''' </summary>
    Public Property MaxError() As Single
        Get
            '*****************************************************
            'DESCRIPTION: Max error used by the network when propogating
            '*****************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                MaxError = mfMaxError
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fNewValue As Single)
            '*****************************************************
            'DESCRIPTION: Max error used by the network when propogating
            '*****************************************************
            mfMaxError = fNewValue
        End Set
    End Property

    ''' <summary>
    ''' The name suggests a count of standard deviations, but nothing here checks or converts the
    ''' value. It is stored and returned exactly as set.
    ''' </summary>
    Public Property OutlierStDev() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                OutlierStDev = mfOutlierStDev
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fNewValue As Single)
            mfOutlierStDev = fNewValue
        End Set
    End Property

    ''' <summary>
    ''' The setter does not reject negative values or values larger than the available bars.
    ''' </summary>
    Public Property WarmUp() As Integer
        Get
            '*****************************************************
            'DESCRIPTION: Denotes number of bars from the left side of a data chart needed to compute a single training sample
            '*****************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                WarmUp = mnWarmUp
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As Integer)
            '*****************************************************
            'DESCRIPTION: Denotes number of bars from the left side of a data chart needed to compute a single training sample
            '*****************************************************
            mnWarmUp = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' Works as a flag: the getter returns the stored Boolean, and False if an exception is
    ''' swallowed.
    ''' </summary>
    Public Property DataMining() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DataMining = mbDataMining
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbDataMining = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Only records the request in mbQuit. Nothing in this method halts work, and passing False
    ''' clears an earlier request.
    ''' </summary>
    Public Sub Quit(ByVal bStop As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ' A plain Boolean assignment. This method has no locking, so any thread that reads the
            ' flag sees the value whenever the write happens to reach it.
            mbQuit = bStop
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Path accepts any string, including Nothing and an empty string. The setter does not check
    ''' whether the location exists.
    ''' </summary>
    Public Property Path() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' The getter hands back the same string reference that was stored. If the filter
                ' catches an exception, the getter returns Nothing.
                Path = msPath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sNewValue As String)
            msPath = sNewValue
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any enuTrainFor value, including an integer cast outside the members 0 to
    ''' 2.
    ''' </summary>
    Public Property TrainFor() As enuTrainFor
        Get
            '*****************************************************
            'DESCRIPTION: denotes whether to utilize a monotonic training regimen (See CNeuron.Bound)
            '*****************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                TrainFor = mnTrainFor
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As enuTrainFor)
            '*****************************************************
            'DESCRIPTION: denotes whether to utilize a monotonic training regimen (See CNeuron.Bound)
            '*****************************************************
            mnTrainFor = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' Precision is a plain Integer with no bounds enforced. A negative value is stored unchanged.
    ''' </summary>
    Public Property Precision() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Precision = mnPrecision
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As Integer)
            mnPrecision = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' Validation is a flag. The amount of data tied to it is held separately in ValidationSamples.
    ''' </summary>
    Public Property Validation() As Boolean
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Validation = mbValidation
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)

            mbValidation = bValue
        End Set
    End Property

    ''' <summary>
    ''' ValidationSamples is a Single, so it can hold a fraction such as 0.2 as easily as a whole
    ''' count. Nothing here says which reading applies or checks the range.
    ''' </summary>
    Public Property ValidationSamples() As Single
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ValidationSamples = mfValidationSamples
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fNewValue As Single)

            mfValidationSamples = fNewValue
        End Set
    End Property

    ''' <summary>
    ''' Generalization pairs with GeneralizationSamples in the same way that Validation pairs with
    ''' ValidationSamples.
    ''' </summary>
    Public Property Generalization() As Boolean
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Generalization = mbGeneralization
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)

            mbGeneralization = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Like ValidationSamples, this is an unchecked Single. Nothing here checks that the two sample
    ''' settings together stay within the data.
    ''' </summary>
    Public Property GeneralizationSamples() As Single
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                GeneralizationSamples = mfGeneralizationSamples
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fNewValue As Single)

            mfGeneralizationSamples = fNewValue
        End Set
    End Property

    ''' <summary>
    ''' Automatic and Manual are stored in separate fields, so both can be True or both False at
    ''' once. Nothing here keeps them exclusive.
    ''' </summary>
    Public Property Automatic() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Automatic = mbAutomatic
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbAutomatic = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' BackTest is a simple flag with the same guarded-getter and plain-setter pattern.
    ''' </summary>
    Public Property BackTest() As Boolean
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                BackTest = mbBackTest
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)

            mbBackTest = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' The existing description does not match the body: the property only stores and returns an
    ''' Integer bar count, with no range check.
    ''' </summary>
    Public Property BarsPriorTo() As Integer
        Get
            '*****************************************************
            'DESCRIPTION: run predictions thru data
            '*****************************************************
            Dim sNativeInfo As String = String.Empty

            Try
                BarsPriorTo = mnBarsPriorTo
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As Integer)
            '*****************************************************
            'DESCRIPTION: run predictions thru data
            '*****************************************************
            mnBarsPriorTo = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' If the filter swallows an exception, the getter returns Date's default value, because
    ''' LastDate was never assigned.
    ''' </summary>
    Public Property LastDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                LastDate = mdLastDate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dNewValue As Date)
            mdLastDate = dNewValue
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because Global is a reserved word in Visual Basic. Callers can still
    ''' write obj.Global without brackets.
    ''' </summary>
    Public Property [Global]() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                [Global] = mbGlobal
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbGlobal = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Dynamic is a flag. The step size stored with it is in DynamicStep.
    ''' </summary>
    Public Property Dynamic() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Dynamic = mbDynamic
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbDynamic = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Stores an enuDynamicStepType. The setter accepts casts of integers outside 0 to 5 without
    ''' complaint.
    ''' </summary>
    Public Property DynamicStep() As enuDynamicStepType
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DynamicStep = mnDynamicStep
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As enuDynamicStepType)
            mnDynamicStep = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' Cluster is a flag with no link checked here to NumIndividuals or to any other setting.
    ''' </summary>
    Public Property Cluster() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Cluster = mbCluster
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbCluster = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' Discretize is a flag. The number of bins stored with it is in NumBins.
    ''' </summary>
    Public Property Discretize() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Discretize = mbDiscretize
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbDiscretize = bNewValue
        End Set
    End Property

    ''' <summary>
    ''' NumBins is a Short, so it can hold -32768 to 32767. Passing a larger Integer needs a
    ''' conversion, which throws on overflow before the setter runs, and zero or negative counts are
    ''' accepted.
    ''' </summary>
    Public Property NumBins() As Short
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumBins = mnNumBins
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As Short)
            mnNumBins = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' NumIndividuals is an Integer with no lower bound, so 0 and negative values are stored
    ''' unchanged.
    ''' </summary>
    Public Property NumIndividuals() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumIndividuals = mnNumIndividuals
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As Integer)
            mnNumIndividuals = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' The getter returns enuNone, which is 0, if the filter swallows an exception before the
    ''' assignment.
    ''' </summary>
    Public Property RescaleMethod() As enuRescaleMethod
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                RescaleMethod = mnRescaleMethod
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNewValue As enuRescaleMethod)
            mnRescaleMethod = nNewValue
        End Set
    End Property

    ''' <summary>
    ''' Manual is stored independently of Automatic, and setting one does not change the other.
    ''' </summary>
    Public Property Manual() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Manual = mbManual
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bNewValue As Boolean)
            mbManual = bNewValue
        End Set
    End Property

End Class
