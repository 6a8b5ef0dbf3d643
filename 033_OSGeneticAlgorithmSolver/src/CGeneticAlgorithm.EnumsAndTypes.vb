' Declares the enumerations, the status callback signature and the read-only flag view of the
' TypeGALookup structure used by the genetic algorithm solver, plus a small library class that
' forwards error-log setup and queries to modOTError. Every getter and wrapper uses the same
' pattern: a Try around a single field read or call, and a Catch guarded by a When filter. The
' filter runs before the stack unwinds. It receives the native exception pointers and sNativeInfo,
' whose text is then logged after the managed stack trace. When the filter returns False, the
' exception passes on to the caller. When it returns True, the exception is logged and a getter or
' function that has not yet returned gives its type's default value.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

    ''' <summary>
    ''' Callback signature for passing a single status text string to a listener.
    ''' </summary>
    Public Delegate Sub UpdateStatusEventHandler(ByVal sStatus As String)

    ''' <summary>
    ''' Numbering starts at 1, so an uninitialised enuGeneType variable holds 0, which matches no
    ''' member.
    ''' </summary>
    Public Enum enuGeneType
        enuBinary = 1
        enuTrinary = 2
        enuContinuous = 3
        enuSymbol = 4
        enuGroup = 5
    End Enum

    ''' <summary>
    ''' Private to CGeneticAlgorithm, so these tuning modes cannot appear in any public signature.
    ''' Members are numbered implicitly from 0, so enuRegular is the default.
    ''' </summary>
    Private Enum enuTuningMode
        enuRegular
        enuHitsHR
        enuHitsHRRatchet
    End Enum

    ''' <summary>
    ''' Implicit numbering from 0 makes enuProfit the value of any unset enuFitnessType field, and
    ''' enuEquityCurve is 7.
    ''' </summary>
    Public Enum enuFitnessType
        enuProfit
        enuAPR
        enuHitRate
        enuSignalToNoise
        enuExcursion
        enuWildersRisk
        enuOmniLanguageFormula
        enuEquityCurve
    End Enum

    ''' <summary>
    ''' Each member has an explicit number, from 0 through 12 with no gaps, so reordering the
    ''' declarations does not change any stored or compared value.
    ''' </summary>
    Public Enum enuGALookupType
        enuPPT = 0
        enuHR = 1
        enuAPR = 2
        enuHits = 3
        enuStDev = 4
        enuUniqueness = 5
        enuSNR = 6
        enuExcursion = 7
        enuWildersRisk = 8
        enuMinActiveGenes = 9
        enuMaxActiveGenes = 10
        enuMinBIT = 11
        enuMaxBIT = 12
    End Enum

    ''' <summary>
    ''' Implicitly numbered from 0, with enuDaily as the default and enuYearly as 5.
    ''' </summary>
    Public Enum enuDynamicStepType
        enuDaily
        enuWeekly
        enuMonthly
        enuQuarterly
        enuBiyearly
        enuYearly
    End Enum

    ''' <summary>
    ''' Implicitly numbered, so an unset value means enuBoth (0).
    ''' </summary>
    Public Enum enuRunFor
        enuBoth
        enuLongs
        enuShorts
    End Enum

    Partial Public Structure TypeGALookup
        ''' <summary>
        ''' Read-only view of the bMinPPT flag. The other Enable properties below wrap their own
        ''' fields in the same way, so callers outside the structure can read these flags but cannot
        ''' change them through properties.
        ''' </summary>
        Public ReadOnly Property EnableMinPPT As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinPPT
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    ' Reached only if the filter accepted the exception. Err.Number and
                    ' Err.Description are taken from the caught exception. CrLf followed by
                    ' NewLine leaves a blank line between the managed trace and the native
                    ' section, and the getter then falls through and returns False.
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinAPR As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinAPR
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property EnableMinHits As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinHits
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property EnableMinUniqueness As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinUniqueness
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property EnableMinHitRate As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinHitRate
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMaxDeviation As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMaxDeviation
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinNumActiveGenes As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinNumActiveGenes
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMaxNumActiveGenes As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMaxNumActiveGenes
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinBarsInTrade As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinBarsInTrade
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property EnableMaxBarsInTrade As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMaxBarsInTrade
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property EnableMinSNR As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinSNR
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinWildersRisk As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinWildersRisk
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        Public ReadOnly Property EnableMinExcursion As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bMinExcursion
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The only property in this structure with a setter. Because TypeGALookup is a value type,
        ''' setting it through a copy, such as one returned by another property or a collection
        ''' indexer, changes only that copy.
        ''' </summary>
        Public Property AutomaticAdjustment As Boolean
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return bAutomaticAdjustment
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
            Set(ByVal value As Boolean)
                ' The assignment has no Try or filter, unlike the getter.
                bAutomaticAdjustment = value
            End Set
        End Property

        ''' <summary>
        ''' If the caught-exception path is taken, this getter returns 0, which is enuPPT, so a
        ''' failure here cannot be told apart from a real enuPPT setting.
        ''' </summary>
        Public ReadOnly Property AutomaticMetric As enuGALookupType
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    Return nAutomaticMetric
                Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
                    modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.CrLf & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
                End Try
            End Get
        End Property

    End Structure

End Class

''' <summary>
''' Thin facade that exposes modOTError's error state and configuration through instance methods.
''' The class keeps no state of its own, so every instance shares the same module-level error state.
''' </summary>
Public Class CGeneticAlgorithmLib

    ''' <summary>
    ''' Passes the log folder and file name straight to modOTError.InitError. If initialisation
    ''' throws and the filter accepts it, the failure is logged with the qualified
    ''' modOTError.LogError.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try

            modOTError.InitError(sPath, sLogFileName)

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                                ControlChars.CrLf & _
                                ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns modOTError's flag. If that call throws and the filter accepts the exception, the
    ''' function falls off the end and returns False, the same value as "no error".
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Dim bToReturn As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            bToReturn = modOTError.ErrorOccurred()

            Return bToReturn

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            ' Unqualified LogError resolves to modOTError.LogError through the module import at
            ' the top of the file.
            LogError(e, Err.Number, Err.Description, e.StackTrace &
                                            ControlChars.CrLf &
                                            ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Delegates clearing of the module-level error state. Any instance clears it for all callers,
    ''' because the state lives in the module.
    ''' </summary>
    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty
        Try

            modOTError.ResetError()

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace &
                                            ControlChars.CrLf &
                                            ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Throws on purpose to exercise the filter-and-log path. Whether the caller sees the exception
    ''' depends on what FilterNativeException returns.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try

            ' The number chosen shows which path ran. For example, True raises -1 and False raises
            ' -2. The source string is passed as it stands.
            Err.Raise(If(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace &
                                            ControlChars.CrLf &
                                            ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overload that passes only the exception type name on to modOTError.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sNativeInfo As String = String.Empty
        Try

            modOTError.AddFilterException(sExceptionTypeName)

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace &
                                      ControlChars.CrLf &
                                      ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overload that also passes an error number with the type name. Both overloads log any
    ''' accepted exception in the same way and return nothing.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeInfo As String = String.Empty
        Try

            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch e As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace &
                                      ControlChars.CrLf &
                                      ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Sub
End Class
