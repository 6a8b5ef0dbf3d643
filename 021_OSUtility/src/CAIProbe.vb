''' <summary>
''' Holds the figures recorded for one probe: rule and record numbers, an integer RuleReqBin array,
''' hit rate, fitness, StdDev, APR, hit count, profit per trade, LongSig and Dynamic flags with two
''' dates, a filter index, and an owned CAIResults collection. Every member is a plain field behind
''' a property, and nothing is computed, validated or cross-checked, so callers must keep related
''' values consistent themselves. The collection is created in the constructor and exposed
''' read-only, so every reader of AIResults works on the same list. Getters read their field inside
''' the EldeLin.modOTError filter-and-log pattern, while setters assign directly.
''' </summary>
Public Class CAIProbe


    ''' <summary>
    ''' Created once in New and never reassigned, because AIResults has no setter, so items are
    ''' added and removed through the returned collection.
    ''' </summary>
    Private moAIResults As CAIResults
    ''' <summary>
    ''' Plain integers with no range check; both read 0 until their setters run.
    ''' </summary>
    Private mnRule, mnRec As Integer
    ''' <summary>
    ''' Stays Nothing until RuleReqBin is assigned, and no length is enforced, so readers must
    ''' handle both a missing and an empty array.
    ''' </summary>
    Private manRuleReqBin() As Integer
    ''' <summary>
    ''' Stored exactly as set; the class never derives HitRate, Hits or ProfitPerTrade from one
    ''' another, so they agree only if callers set them together.
    ''' </summary>
    Private mfHitRate As Single
    Private mfFitness As Single
    Private mfStdDev, mfAPR As Single
    Private mnHits As Integer
    Private mfProfitPerTrade As Single
    Private mbLongSig As Boolean
    ''' <summary>
    ''' Defaults to False, and nothing here ties it to the two dates, which keep Date's default
    ''' value until assigned.
    ''' </summary>
    Private mbDynamic As Boolean
    Private mdDynamicDate As Date
    Private mdDynamicStartDate As Date

    'relevant rule filter index (corresponds to IndexOfFilter field in interval index dbs)
    Private mnFilterIndex As Integer

    ''' <summary>
    ''' The collection must exist before AIResults is read, because the property returns this
    ''' reference and never creates one itself.
    ''' </summary>
    Public Sub New()
        moAIResults = New CAIResults
    End Sub

    Public ReadOnly Property AIResults() As CAIResults
        Get
            ' sProcName starts empty and is passed to the filter; whatever it holds when the
            ' handler runs is appended to the logged stack text.
            Dim sProcName As String = String.Empty
            Try


                ' Assigning to the property name sets the return value, so reading the getter only
                ' ever hands back the reference made in New.
                AIResults = moAIResults


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                ' The exception is logged and not rethrown, so control leaves the getter normally
                ' with whatever return value was set, here Nothing.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property

    Public Property Rule() As Integer
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Same read-and-log pattern as AIResults; a handled exception would make Rule
                ' return 0.
                Rule = mnRule


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Setters have no Try block, so any exception here reaches the caller without passing
            ' through the logging filter.
            mnRule = Value
        End Set
    End Property

    Public Property Rec() As Integer
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Any integer is accepted and returned unchanged; 0 also stands for never set.
                Rec = mnRec


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnRec = Value
        End Set
    End Property

    Public Property RuleReqBin() As Integer()
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returns the array reference itself, so element changes made by a caller are seen
                ' by this probe and by anyone else holding the array.
                RuleReqBin = manRuleReqBin


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer())
            ' Stores the caller's reference rather than a copy; later edits to that array change
            ' what RuleReqBin returns.
            manRuleReqBin = Value
        End Set
    End Property

    Public Property HitRate() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returned as stored; no scaling is applied, so the caller's units are kept.
                HitRate = mfHitRate


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfHitRate = Value
        End Set
    End Property

    Public Property Fitness() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returned unchanged; no ordering or comparison against other probes happens in
                ' this class.
                Fitness = mfFitness


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFitness = Value
        End Set
    End Property


    Public Property StdDev() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                StdDev = mfStdDev


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfStdDev = Value
        End Set
    End Property

    Public Property APR() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returned as stored; a handled exception would give 0 rather than an error.
                APR = mfAPR


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfAPR = Value
        End Set
    End Property

    Public Property Hits() As Integer
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Independent of HitRate; changing one does not update the other.
                Hits = mnHits


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnHits = Value
        End Set
    End Property

    Public Property ProfitPerTrade() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                ProfitPerTrade = mfProfitPerTrade


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfProfitPerTrade = Value
        End Set
    End Property

    Public Property LongSig() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Defaults to False when never set, so an unset probe reads the same as one
                ' explicitly set False.
                LongSig = mbLongSig


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLongSig = Value
        End Set
    End Property

    Public Property Dynamic() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Read independently of the dates, so a probe can report Dynamic as True while its
                ' dates are still at their default.
                Dynamic = mbDynamic


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDynamic = Value
        End Set
    End Property

    Public Property DynamicDate() As Date
        Get
            Dim sProcName As String = String.Empty
            Try


                DynamicDate = mdDynamicDate


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdDynamicDate = Value
        End Set
    End Property

    Public Property DynamicStartDate() As Date
        Get
            Dim sProcName As String = String.Empty
            Try


                ' No check keeps DynamicStartDate at or before DynamicDate; the two are stored
                ' separately.
                DynamicStartDate = mdDynamicStartDate


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdDynamicStartDate = Value
        End Set
    End Property

    Public Property FilterIndex() As Integer
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Defaults to 0, which is indistinguishable from an explicitly assigned index 0.
                FilterIndex = mnFilterIndex


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterIndex = Value
        End Set
    End Property

End Class 'CAIProbe
