' Exposes CGeneticAlgorithm's constraint, auto-disable, fitness, weighting, penalty, rerun and
' filter settings as public read/write properties, each backed by its own private m-prefixed
' field. Every getter reads its field inside a Try block whose Catch is guarded by
' FilterNativeException, so a caught exception is logged with both managed and native stack text.
' Setters write straight to the field with no Try block, except FitnessType, which also replaces
' negative values. No property reads or writes another property's field, so the settings can be
' assigned in any order. The class also declares ISerializable, so it must provide its own
' GetObjectData.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Imports EldeLin.modOTError
Imports OSUtility.modStatUtils
Imports System.Threading.Thread
Imports OSUtility.modUtility
Imports OSUtility


Partial Public Class CGeneticAlgorithm

    Implements ISerializable

#Region " Wrapped Properties "
    ''' <summary>
    ''' Boolean switch kept in mbConstraintMaxHitsEnabled; a value written by the setter comes back
    ''' unchanged from the getter.
    ''' </summary>
    Public Property ConstraintMaxHitsEnabled() As Boolean
        Get
            ' Starts empty and is passed to FilterNativeException along with
            ' Marshal.GetExceptionPointers while the exception filter runs, which is before the
            ' stack unwinds; whatever text it holds afterwards is appended to the managed stack
            ' trace under the NATIVE EXCEPTION INFO/STACK header.
            Dim strNativeStack As String = String.Empty
            ' The Catch is guarded by a When filter, so the exception is handled here only if
            ' FilterNativeException returns True. If it returns False, the exception passes on to
            ' the caller. The colon puts LogError on the Catch line as the first statement of the
            ' handler, with False as its last argument.
            Try
                ' Assigning to the property's own name sets the getter's return value. If the
                ' handler runs before this assignment completes, the getter ends without a value
                ' and returns the Boolean default, False.
                ConstraintMaxHitsEnabled = mbConstraintMaxHitsEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Stored without validation or logging; only the getter uses the guarded Try pattern.
            mbConstraintMaxHitsEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Separate field from ConstraintMaxHitsEnabled, so switching one flag never changes the other.
    ''' </summary>
    Public Property ConstraintMaxGenesEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMaxGenesEnabled = mbConstraintMaxGenesEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbConstraintMaxGenesEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Single-precision value with no range check in the setter: 1.5, 0 or -2 are all stored
    ''' exactly as given. Single keeps roughly seven significant digits, so a value such as 0.1 is
    ''' held only approximately.
    ''' </summary>
    Public Property ConstraintMinUniqueness() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ' A handled exception here leaves the getter returning 0.0, the Single default,
                ' rather than the stored threshold.
                ConstraintMinUniqueness = mfConstraintMinUniqueness
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfConstraintMinUniqueness = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in a field apart from ConstraintMinUniqueness; setting the threshold does not turn this
    ''' flag on, and clearing the flag leaves the threshold untouched.
    ''' </summary>
    Public Property ConstraintMinUniquenessEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMinUniquenessEnabled = mbConstraintMinUniquenessEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbConstraintMinUniquenessEnabled = value
        End Set
    End Property


    ''' <summary>
    ''' Single threshold with no clamping in the setter; its on/off state is held separately in
    ''' ConstraintMinHitRateEnabled.
    ''' </summary>
    Public Property ConstraintMinHitRate() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMinHitRate = mfConstraintMinHitRate
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfConstraintMinHitRate = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of ConstraintMinHitRate: assigning True here and never setting the rate leaves
    ''' the rate at whatever its field already holds.
    ''' </summary>
    Public Property ConstraintMinHitRateEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMinHitRateEnabled = mbConstraintMinHitRateEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbConstraintMinHitRateEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Single value stored as given; nothing here rejects a negative excursion or one larger than
    ''' any other setting.
    ''' </summary>
    Public Property ConstraintMaxExcursion() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMaxExcursion = mfConstraintMaxExcursion
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfConstraintMaxExcursion = value
        End Set
    End Property

    ''' <summary>
    ''' Flag paired by name with ConstraintMaxExcursion, but each lives in its own field and is
    ''' assigned separately.
    ''' </summary>
    Public Property ConstraintMaxExcursionEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMaxExcursionEnabled = mbConstraintMaxExcursionEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbConstraintMaxExcursionEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Single threshold with no validation in the setter; its enable flag is
    ''' ConstraintMinECEnabled.
    ''' </summary>
    Public Property ConstraintMinEC() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMinEC = mfConstraintMinEC
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfConstraintMinEC = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch for the ConstraintMinEC threshold, held in mbConstraintMinECEnabled.
    ''' </summary>
    Public Property ConstraintMinECEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMinECEnabled = mbConstraintMinECEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbConstraintMinECEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Integer count stored as given. Nothing here keeps it at or below
    ''' ConstraintMaxNumActiveGenes: setting Min to 10 and Max to 5 stores both values unchanged.
    ''' </summary>
    Public Property ConstraintMinNumActiveGenes() As Integer
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ' A handled exception leaves this getter returning 0, the Integer default.
                ConstraintMinNumActiveGenes = mnConstraintMinNumActiveGenes
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnConstraintMinNumActiveGenes = value
        End Set
    End Property

    ''' <summary>
    ''' Integer upper count, written without a check against ConstraintMinNumActiveGenes or against
    ''' zero; a negative value is stored as is.
    ''' </summary>
    Public Property ConstraintMaxNumActiveGenes() As Integer
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ConstraintMaxNumActiveGenes = mnConstraintMaxNumActiveGenes
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnConstraintMaxNumActiveGenes = value
        End Set
    End Property
    ''' <summary>
    ''' Boolean switch held in mbAutoDisableGenes, set separately from AutoDisablePercent,
    ''' AutoDisableHighest and AutoDisableMetric.
    ''' </summary>
    Public Property AutoDisableGenes() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                AutoDisableGenes = mbAutoDisableGenes
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbAutoDisableGenes = value
        End Set
    End Property

    ''' <summary>
    ''' Single stored without range checking; no scale is enforced here, so both 0.25 and 25 are
    ''' accepted and read back as written.
    ''' </summary>
    Public Property AutoDisablePercent() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                AutoDisablePercent = mfAutoDisablePercent
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfAutoDisablePercent = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean held in mbAutoDisableHighest; it is written only by this setter in this code.
    ''' </summary>
    Public Property AutoDisableHighest() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                AutoDisableHighest = mbAutoDisableHighest
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbAutoDisableHighest = value
        End Set
    End Property
    ''' <summary>
    ''' Boolean held in mbShowDisableLong; the setter only stores the value.
    ''' </summary>
    Public Property ShowDisableLong() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ShowDisableLong = mbShowDisableLong
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbShowDisableLong = value

        End Set
    End Property

    ''' <summary>
    ''' Integer code stored as given, with no check against a defined list of values; any Integer,
    ''' including negatives, is accepted.
    ''' </summary>
    Public Property AutoDisableMetric() As Integer
        Get
            Dim strNativeStack As String = String.Empty
            Try
                AutoDisableMetric = mnAutoDisableMetric
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnAutoDisableMetric = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as enuFitnessType and backed by mnFitnessType; this is the only property in the group
    ''' whose setter changes its input.
    ''' </summary>
    Public Property FitnessType() As enuFitnessType
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FitnessType = mnFitnessType
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As enuFitnessType)
            ' Enum values are not range-checked in VB, so a negative number can reach this setter.
            ' Any value below zero, for example -1, is replaced with enuProfit before being
            ' stored. Zero and positive values pass through unchanged, even ones that match no
            ' defined member.
            If Value < 0 Then
                Value = enuFitnessType.enuProfit
            End If
            ' Stores the value after the negative check, so mnFitnessType is never written with a
            ' negative value through this setter.
            mnFitnessType = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch held in mbRecencyWeighting, kept apart from WeightingCoefficient.
    ''' </summary>
    Public Property RecencyWeighting() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                RecencyWeighting = mbRecencyWeighting
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbRecencyWeighting = value
        End Set
    End Property

    ''' <summary>
    ''' Single coefficient stored without limits; changing it does not change RecencyWeighting.
    ''' </summary>
    Public Property WeightingCoefficient() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                WeightingCoefficient = mfWeightingCoefficient
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfWeightingCoefficient = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch held in mbPenaltyFunction, independent of PenaltyMultiplier.
    ''' </summary>
    Public Property PenaltyFunction() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                PenaltyFunction = mbPenaltyFunction
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbPenaltyFunction = value
        End Set
    End Property

    ''' <summary>
    ''' Single multiplier with no range check; zero and negative values are stored as given.
    ''' </summary>
    Public Property PenaltyMultiplier() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                PenaltyMultiplier = mfPenaltyMultiplier
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfPenaltyMultiplier = value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter map ReRun onto a field named mbRerun, whose casing differs; VB identifiers
    ''' are case-insensitive, so the casing has no effect.
    ''' </summary>
    Public Property ReRun() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ReRun = mbRerun
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbRerun = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean held in mbORFilters and set independently of the individual filter values and enable
    ''' flags below.
    ''' </summary>
    Public Property ORFilters() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                ORFilters = mbORFilters
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbORFilters = value
        End Set
    End Property

    ''' <summary>
    ''' Single threshold with no validation in the setter; its on/off state is held in
    ''' FilterProfitEnabled.
    ''' </summary>
    Public Property FilterProfit() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterProfit = mfFilterProfit
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfFilterProfit = value
        End Set
    End Property

    ''' <summary>
    ''' Separate field from FilterProfit; setting the value does not enable it, and disabling it
    ''' leaves the stored value in place.
    ''' </summary>
    Public Property FilterProfitEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterProfitEnabled = mbFilterProfitEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbFilterProfitEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Single threshold stored exactly as given; paired by name with FilterAPREnabled.
    ''' </summary>
    Public Property FilterAPR() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterAPR = mfFilterAPR
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfFilterAPR = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch for FilterAPR, held in mbFilterAPREnabled.
    ''' </summary>
    Public Property FilterAPREnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterAPREnabled = mbFilterAPREnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbFilterAPREnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Single stored without a check on sign; a negative standard-deviation limit is accepted as
    ''' given.
    ''' </summary>
    Public Property FilterStdDev() As Single
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterStdDev = mfFilterStdDev
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfFilterStdDev = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch for FilterStdDev, kept in its own field mbFilterStdDevEnabled.
    ''' </summary>
    Public Property FilterStdDevEnabled() As Boolean
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterStdDevEnabled = mbFilterStdDevEnabled
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbFilterStdDevEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Integer value with no validation in the setter. It has no enable flag among these
    ''' properties, and a handled exception in its getter returns 0.
    ''' </summary>
    Public Property FilterHits() As Integer
        Get
            Dim strNativeStack As String = String.Empty
            Try
                FilterHits = mnFilterHits
            Catch Exception As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack) : LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnFilterHits = value
        End Set
    End Property
#End Region

End Class
