' Holds the run settings of the genetic algorithm solver as read/write properties, each backed by
' one private field of the class, which the solver's other code can read directly. A getter copies
' its field into the property name, which becomes the return value. Around that read sits a Try
' whose exception filter hands the native exception pointers to EldeLin.modOTError, which logs the
' details without rethrowing. A setter writes its field straight through. The properties do not
' depend on each other, so callers may set them in any order. Option Strict Off lets numeric and
' enum values be converted implicitly when a property is assigned.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports OSUtility.ArrayUtility
Imports OSUtility.StringUtility
Imports OSUtility.XmlUtility

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region "Private vars"

#End Region


#Region "public interface -property assessors"
    ''' <summary>
    ''' Boolean switch kept in mbFrequencyDomain. Nothing in this class reacts when it changes; the
    ''' new value only takes effect when other code reads it.
    ''' </summary>
    Public Property FrequencyDomain() As Boolean
        Get
            ' Starts empty and is handed to the filter along with the exception pointers. Its text
            ' then goes into the log message after the native-info heading.
            Dim sNativeInfo As String = String.Empty
            ' Every getter in this class follows this pattern. The When filter runs before the
            ' stack unwinds, and that is the only point where Marshal.GetExceptionPointers
            ' still refers to the exception being handled. If the filter returns False, the
            ' Catch is skipped and the exception passes on to the caller unlogged.
            Try
                ' In VB, assigning to the property's own name sets the value the Get returns when
                ' it reaches End Get, so no Return statement is needed.
                FrequencyDomain = mbFrequencyDomain
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                ' After a logged exception the getter still returns normally, because nothing
                ' is rethrown. The property name was never assigned, so the result is the
                ' default of its type: False, 0 or Nothing. Err.Number and Err.Description are
                ' filled in by the VB runtime when the Catch is entered.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            ' The setters have no Try and no checks, so any value, including zero or a
            ' negative number, is stored exactly as given.
            mbFrequencyDomain = Value
        End Set
    End Property
    ''' <summary>
    ''' The path setting, backed by msPath. Whatever string was last stored comes back unchanged,
    ''' including Nothing or an empty string, because nothing here trims, checks or normalises it.
    ''' </summary>
    Public Property Path() As String
        Get
            ' Same native-info buffer as in every other getter. It is local, so one call's text
            ' never leaks into another's log entry.
            Dim sNativeInfo As String = String.Empty
            Try
                Path = msPath
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                ' The logged text is the managed stack trace, two line breaks, the heading, then
                ' sNativeInfo. If the filter adds nothing, the heading still appears with an empty
                ' section beneath it.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As String)
            ' .NET strings are immutable, so keeping the caller's reference means the stored path
            ' cannot change afterwards unless this setter is called again.
            msPath = Value
        End Set
    End Property


    ''' <summary>
    ''' Exposes mnRunFor as enuRunFor. The getter returns exactly the number stored, so a value
    ''' outside the enum comes back unchanged rather than being mapped to a member.
    ''' </summary>
    Public Property RunFor() As enuRunFor
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' If the read fails and the filter accepts the exception, the result is the enum's
                ' zero value, whatever member that may be.
                RunFor = mnRunFor
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As enuRunFor)
            ' With Option Strict Off an Integer can be passed here without a cast, so RunFor
            ' may hold a number that is not one of the enuRunFor members.
            mnRunFor = Value
        End Set
    End Property


    ''' <summary>
    ''' Dynamic, DynamicStep and DynamicLockTrainedPeriods live in three separate fields. Turning
    ''' Dynamic off does not reset the other two, and they keep their values for when it is turned
    ''' back on.
    ''' </summary>
    Public Property Dynamic() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dynamic = mbDynamic
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbDynamic = Value
        End Set
    End Property


    ''' <summary>
    ''' Step type for the dynamic mode, kept in mnDynamicStep. It is stored and returned whether or
    ''' not Dynamic is True.
    ''' </summary>
    Public Property DynamicStep() As enuDynamicStepType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DynamicStep = mnDynamicStep
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As enuDynamicStepType)
            ' As with RunFor, an implicit Integer conversion lets this hold a value outside
            ' enuDynamicStepType.
            mnDynamicStep = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag in mbDynamicLockTrainedPeriods. Its setter changes no other field.
    ''' </summary>
    Public Property DynamicLockTrainedPeriods() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DynamicLockTrainedPeriods = mbDynamicLockTrainedPeriods
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbDynamicLockTrainedPeriods = Value
        End Set
    End Property


    ''' <summary>
    ''' Boolean flag held in mbDontCare, read and written with the same getter and setter pattern as
    ''' the other switches.
    ''' </summary>
    Public Property DontCare() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DontCare = mbDontCare
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbDontCare = Value
        End Set
    End Property

    ''' <summary>
    ''' Automatic and AutomaticConstraintTuning are separate fields. Setting Automatic to False
    ''' leaves AutomaticConstraintTuning at its last value.
    ''' </summary>
    Public Property Automatic() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Automatic = mbAutomatic
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbAutomatic = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in mbAutomaticConstraintTuning. No constraint value or Enabled flag below is read or
    ''' changed when this is set.
    ''' </summary>
    Public Property AutomaticConstraintTuning() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AutomaticConstraintTuning = mbAutomaticConstraintTuning
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbAutomaticConstraintTuning = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer count kept in mnECMaxPositions. It is returned exactly as stored, and its full range
    ''' is Integer.MinValue to Integer.MaxValue.
    ''' </summary>
    Public Property ECMaxPositions() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ECMaxPositions = mnECMaxPositions
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Any Integer is accepted, so a zero or negative position count is stored
            ' unchanged.
            mnECMaxPositions = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean in mbDataPeriod. Together with BarsPriorTo and LastDate it forms a group of three
    ''' stored values that this class never checks against each other.
    ''' </summary>
    Public Property DataPeriod() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DataPeriod = mbDataPeriod
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbDataPeriod = Value
        End Set
    End Property

    ''' <summary>
    ''' Bar count held in mnBarsPriorTo and read back through the usual guarded getter.
    ''' </summary>
    Public Property BarsPriorTo() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BarsPriorTo = mnBarsPriorTo
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Accepts any Integer. DataPeriod, BarsPriorTo and LastDate are stored
            ' independently, and setting one never changes the others.
            mnBarsPriorTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Date held in mdLastDate. If a logged exception occurs, the Nothing default of a Date is
    ''' DateTime.MinValue, not a null value.
    ''' </summary>
    Public Property LastDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Date is a value type, so the caller receives a copy, and changing it does not
                ' affect mdLastDate.
                LastDate = mdLastDate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Date)
            ' The full value is kept, time of day included. No truncation to whole days is done
            ' here.
            mdLastDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Short limits the rate to -32768 through 32767. With Option Strict Off, assigning an Integer
    ''' such as 40000 compiles, but the implicit narrowing throws an OverflowException at the
    ''' assignment, before this setter runs.
    ''' </summary>
    Public Property MutationRate() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MutationRate = mnMutationRate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Short)
            ' Stored without scaling. Any unit or percentage meaning is applied by whichever code
            ' reads mnMutationRate.
            mnMutationRate = Value
        End Set
    End Property

    ''' <summary>
    ''' CombineHits, ConsecutiveBars and CombineUpToExit are three independent fields. Turning
    ''' combining on or off does not clear or change the bar count or the up-to-exit flag.
    ''' </summary>
    Public Property CombineHits() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CombineHits = mbCombineHits
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbCombineHits = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer bar count in mnConsecutiveBars, returned as last set.
    ''' </summary>
    Public Property ConsecutiveBars() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConsecutiveBars = mnConsecutiveBars
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Stored whatever CombineHits or CombineUpToExit hold, so a bar count can be set
            ' while combining is off.
            mnConsecutiveBars = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean in mbCombineUpToExit. Its setter writes only that field, so it can be True while
    ''' CombineHits is False.
    ''' </summary>
    Public Property CombineUpToExit() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CombineUpToExit = mbCombineUpToExit
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbCombineUpToExit = Value
        End Set
    End Property

    ''' <summary>
    ''' The public name differs from its backing field, mbUploadInputStats. Code elsewhere in the
    ''' class that reads or writes the field directly shares this value.
    ''' </summary>
    Public Property UploadInputStatsEnabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                UploadInputStatsEnabled = mbUploadInputStats
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbUploadInputStats = Value
        End Set
    End Property

    ''' <summary>
    ''' One of three auto-input settings, each in its own field. This one is the on/off switch.
    ''' </summary>
    Public Property AutoInputs() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AutoInputs = mbAutoInputs
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Switching AutoInputs leaves AutoInputsMaxInputs and
            ' AutoInputsNumInputReplacement untouched. Those two keep their values whether
            ' auto inputs are on or off.
            mbAutoInputs = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum number of inputs, in mnAutoInputsMaxInputs. It is returned as given, with no lower
    ''' or upper bound applied.
    ''' </summary>
    Public Property AutoInputsMaxInputs() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AutoInputsMaxInputs = mnAutoInputsMaxInputs
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            ' No check ties this to AutoInputsNumInputReplacement. A replacement count larger
            ' than the maximum is accepted.
            mnAutoInputsMaxInputs = value
        End Set
    End Property

    ''' <summary>
    ''' Replacement count in mnAutoInputsNumInputReplacement. It is read with the same guarded
    ''' getter and written straight through.
    ''' </summary>
    Public Property AutoInputsNumInputReplacement() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AutoInputsNumInputReplacement = mnAutoInputsNumInputReplacement
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnAutoInputsNumInputReplacement = value
        End Set
    End Property

    ''' <summary>
    ''' Single keeps about seven significant digits, so a limit of 1234567.89 is stored and read
    ''' back as 1234568.
    ''' </summary>
    Public Property ConstraintMinProfit() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinProfit = mfConstraintMinProfit
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Single)
            ' Stored even when ConstraintMinProfitEnabled is False, so a limit can be prepared
            ' before the check is enabled.
            mfConstraintMinProfit = Value
        End Set
    End Property

    ''' <summary>
    ''' Enable flag for the minimum-profit limit. Setting it leaves ConstraintMinProfit's stored
    ''' number as it was.
    ''' </summary>
    Public Property ConstraintMinProfitEnabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinProfitEnabled = mbConstraintMinProfitEnabled
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbConstraintMinProfitEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Single-precision APR limit in mfConstraintMinAPR, stored exactly as the Single conversion
    ''' gives it.
    ''' </summary>
    Public Property ConstraintMinAPR() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinAPR = mfConstraintMinAPR
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Single)
            mfConstraintMinAPR = Value
        End Set
    End Property

    ''' <summary>
    ''' Single limit in mfConstraintMinHRProfit. It is read and written the same way as the other
    ''' Single constraints.
    ''' </summary>
    Public Property ConstraintMinHRProfit() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinHRProfit = mfConstraintMinHRProfit
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Single)
            mfConstraintMinHRProfit = Value
        End Set
    End Property

    Public Property ConstraintMinAPREnabled() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinAPREnabled = mbConstraintMinAPREnabled
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Single)
            mbConstraintMinAPREnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Single limit in mfConstraintMinRewardRisk. Zero and negative values are kept unchanged,
    ''' because the setter applies no range.
    ''' </summary>
    Public Property ConstraintMinRewardRisk() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinRewardRisk = mfConstraintMinRewardRisk
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Single)
            mfConstraintMinRewardRisk = Value
        End Set
    End Property

    ''' <summary>
    ''' Adjusted minimum hit count, a separate field from the raw ConstraintMinHits. Reading it
    ''' never recomputes it from the raw value.
    ''' </summary>
    Public Property ConstraintMinHitsAdjusted() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinHitsAdjusted = mnConstraintMinHitsAdjusted
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Written directly, with no link to ConstraintMinHits. A caller that changes the
            ' raw limit must set this value as well if the two are meant to agree.
            mnConstraintMinHitsAdjusted = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw minimum hit count in mnConstraintMinHits.
    ''' </summary>
    Public Property ConstraintMinHits() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinHits = mnConstraintMinHits
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Not compared with ConstraintMaxHits, so the min and max can be set in either
            ' order, and a min above the max is accepted.
            mnConstraintMinHits = Value
        End Set
    End Property

    ''' <summary>
    ''' Enable flag for the minimum-hits limit. It leaves both the raw and the adjusted minimum
    ''' unchanged.
    ''' </summary>
    Public Property ConstraintMinHitsEnabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMinHitsEnabled = mbConstraintMinHitsEnabled
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbConstraintMinHitsEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Adjusted maximum hit count in mnConstraintMaxHitsAdjusted. It is returned as last set, never
    ''' derived on read.
    ''' </summary>
    Public Property ConstraintMaxHitsAdjusted() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMaxHitsAdjusted = mnConstraintMaxHitsAdjusted
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Written directly, like the min adjusted value. Changing ConstraintMaxHits leaves
            ' this unchanged.
            mnConstraintMaxHitsAdjusted = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw maximum hit count, read through the same filtered Try as every other getter.
    ''' </summary>
    Public Property ConstraintMaxHits() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConstraintMaxHits = mnConstraintMaxHits
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(Value As Integer)
            ' Writes only mnConstraintMaxHits, so ConstraintMinHits and both adjusted hit counts
            ' keep their current values.
            mnConstraintMaxHits = Value
        End Set
    End Property

#End Region

End Class
