' Holds the genetic algorithm's filter settings as public properties over m-prefixed fields, plus
' name-to-id lookups and counts for symbols and groups and a row count read from a Jet database.
' Most filters come in pairs: a threshold value and a Boolean Enabled property, each read and
' written on its own, so setting a threshold never changes its flag. Most getters wrap the field
' read in a Try whose Catch runs only when FilterNativeException, given
' Marshal.GetExceptionPointers() and sNativeStack, returns True; a caught exception is passed to
' LogError and the getter then returns its type's default. Every setter stores the value as given,
' with no range or consistency checks.
Imports OSUtility
Imports OSUtility.CUtility
Imports OSUtility.modDBUtils
Imports EldeLin.modOTError
Imports System.ServiceModel
Imports System.Runtime.InteropServices


Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' First of the guarded getters; the same Try and filter pattern repeats in every getter below
    ''' that has one.
    ''' </summary>
    Public Property FilterHitsEnabled() As Boolean
        Get
            ' Starts empty and is handed to FilterNativeException during the exception filter, so
            ' whatever text it holds afterwards is what gets logged under the native-stack
            ' heading.
            Dim sNativeStack As String = String.Empty
            Try
                FilterHitsEnabled = mbFilterHitsEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                ' The When clause runs before the stack unwinds, which is why
                ' Marshal.GetExceptionPointers() still refers to the live exception; if the filter
                ' returns False, nothing is caught here and the exception reaches the caller.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Stored as given; changing it does not touch FilterHitRate or any other filter field.
            mbFilterHitsEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Single-precision threshold paired with FilterHitRateEnabled; because the two are stored
    ''' separately, a rate can be set while its flag stays False.
    ''' </summary>
    Public Property FilterHitRate() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterHitRate = mfFilterHitRate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterHitRate = Value
        End Set
    End Property

    ''' <summary>
    ''' If the getter's filter catches a fault, the property returns False, the same as a disabled
    ''' flag.
    ''' </summary>
    Public Property FilterHitRateEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterHitRateEnabled = mbFilterHitRateEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterHitRateEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer threshold paired with FilterRuleNumberEnabled; the setter accepts any Integer,
    ''' including zero or negative values.
    ''' </summary>
    Public Property FilterRuleNumber() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterRuleNumber = mnFilterRuleNumber
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterRuleNumber = Value
        End Set
    End Property

    Public Property FilterRuleNumberEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterRuleNumberEnabled = mbFilterRuleNumberEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterRuleNumberEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower bound that pairs with FilterMaxNumActiveGenes; the setters never compare the two, so a
    ''' minimum above the maximum is stored as is. Each bound has its own Enabled flag, so either
    ''' can be active alone.
    ''' </summary>
    Public Property FilterMinNumActiveGenes() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinNumActiveGenes = mnFilterMinNumActiveGenes
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterMinNumActiveGenes = Value
        End Set
    End Property

    ''' <summary>
    ''' Upper bound; a caught fault in this getter yields 0 rather than the stored value.
    ''' </summary>
    Public Property FilterMaxNumActiveGenes() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMaxNumActiveGenes = mnFilterMaxNumActiveGenes
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnFilterMaxNumActiveGenes = Value
        End Set
    End Property

    ''' <summary>
    ''' Enables only the minimum bound; FilterMaxNumActiveGenesEnabled governs the maximum
    ''' separately.
    ''' </summary>
    Public Property FilterMinNumActiveGenesEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinNumActiveGenesEnabled = mbFilterMinNumActiveGenesEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinNumActiveGenesEnabled = Value
        End Set
    End Property

    Public Property FilterMaxNumActiveGenesEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMaxNumActiveGenesEnabled = mbFilterMaxNumActiveGenesEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMaxNumActiveGenesEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Threshold gated by FilterMinSNREnabled; a caught fault in the getter yields 0.
    ''' </summary>
    Public Property FilterMinSNR() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinSNR = mfFilterMinSNR
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinSNR = Value
        End Set
    End Property

    Public Property FilterMinSNREnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinSNREnabled = mbFilterMinSNREnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinSNREnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Threshold gated by FilterMinExcursionEnabled; stored unchanged, including negative values.
    ''' </summary>
    Public Property FilterMinExcursion() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinExcursion = mfFilterMinExcursion
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinExcursion = Value
        End Set
    End Property

    Public Property FilterMinExcursionEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinExcursionEnabled = mbFilterMinExcursionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinExcursionEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Threshold gated by FilterMinWildersRiskEnabled; the getter follows the guarded pattern.
    ''' </summary>
    Public Property FilterMinWildersRisk() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinWildersRisk = mfFilterMinWildersRisk
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfFilterMinWildersRisk = Value
        End Set
    End Property

    Public Property FilterMinWildersRiskEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinWildersRiskEnabled = mbFilterMinWildersRiskEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinWildersRiskEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the guarded getters, this one has no Try, so any exception here reaches the caller
    ''' directly instead of being logged. The value is held as a Single, so fractional values are
    ''' kept unchanged.
    ''' </summary>
    Public Property FilterMinBarsInTrade() As Single
        Get
            FilterMinBarsInTrade = mfFilterMinBarsInTrade
        End Get
        Set(ByVal Value As Single)
            mfFilterMinBarsInTrade = Value
        End Set
    End Property


    ''' <summary>
    ''' Flag for FilterMinBarsInTrade; its getter is guarded even though the value's getter is not.
    ''' </summary>
    Public Property FilterMinBarsInTradeEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinBarsInTradeEnabled = mbFilterMinBarsInTradeEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinBarsInTradeEnabled = Value
        End Set
    End Property


    ''' <summary>
    ''' Upper counterpart to FilterMinBarsInTrade, also unguarded; the setters do not check that the
    ''' minimum stays at or below this maximum.
    ''' </summary>
    Public Property FilterMaxBarsInTrade() As Single
        Get
            FilterMaxBarsInTrade = mfFilterMaxBarsInTrade
        End Get
        Set(ByVal Value As Single)
            mfFilterMaxBarsInTrade = Value
        End Set
    End Property

    Public Property FilterMaxBarsInTradeEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMaxBarsInTradeEnabled = mbFilterMaxBarsInTradeEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMaxBarsInTradeEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Unguarded getter; the on/off state for this threshold lives in FilterMinUniquenessEnabled
    ''' below.
    ''' </summary>
    Public Property FilterMinUniqueness() As Single
        Get
            FilterMinUniqueness = mfFilterMinUniqueness
        End Get
        Set(ByVal Value As Single)
            mfFilterMinUniqueness = Value
        End Set
    End Property

    Public Property FilterMinUniquenessEnabled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                FilterMinUniquenessEnabled = mbFilterMinUniquenessEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbFilterMinUniquenessEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Single value with no companion Enabled property and no Try in its getter.
    ''' </summary>
    Public Property DesiredSignals() As Single
        Get
            DesiredSignals = mfDesiredSignals
        End Get
        Set(ByVal Value As Single)
            mfDesiredSignals = Value
        End Set
    End Property

    ''' <summary>
    ''' Guarded Boolean switch; it and AutomaticMetric are stored separately, so the metric keeps
    ''' its value while adjustment is off.
    ''' </summary>
    Public Property AutomaticAdjustment() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                AutomaticAdjustment = mbAutomaticAdjustment
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbAutomaticAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored enuGALookupType member unchanged; there is no Try, so faults propagate.
    ''' </summary>
    Public Property AutomaticMetric() As enuGALookupType
        Get
            AutomaticMetric = mnAutomaticMetric
        End Get
        Set(ByVal Value As enuGALookupType)
            mnAutomaticMetric = Value
        End Set
    End Property


    ''' <summary>
    ''' Maps a symbol name to its integer id through mlistSymbols. An unknown name returns the
    ''' current count instead of failing: with three stored symbols, any unknown name yields 3, and
    ''' different unknown names all get that same 3 until the collection grows. There is no Try or
    ''' Nothing check here, so if mlistSymbols is Nothing the call raises to the caller.
    ''' </summary>
    Public Function SymbolID(ByVal sSymbol As String) As Integer
        ' The lookup key is the SQLFixup form of the name, not the raw text passed in.
        sSymbol = SQLFixup(sSymbol)
        If mlistSymbols.ContainsKey(sSymbol) = False Then
            SymbolID = mlistSymbols.Count
            Exit Function
        End If
        ' Reached only when the key exists, so the indexer cannot fail on a missing key.
        SymbolID = mlistSymbols(sSymbol)
    End Function

    ''' <summary>
    ''' Same lookup as SymbolID, against mlistGroups, but guarded: if the filter catches a fault the
    ''' result is 0, which looks the same as a real id of 0 or the count of an empty collection.
    ''' </summary>
    Public Function GroupID(ByVal sGroup As String) As Integer
        Dim sNativeStack As String = String.Empty
        Try
            sGroup = SQLFixup(sGroup)
            If mlistGroups.ContainsKey(sGroup) = False Then
                ' Count doubles as the result for unknown names; for example, two stored groups
                ' make any unknown name return 2.
                GroupID = mlistGroups.Count
                Exit Function
            End If
            GroupID = mlistGroups(sGroup)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function NumSymbols() As Integer
        Dim sNativeStack As String = String.Empty
        Try
            ' A collection that is Nothing counts as empty, so callers get 0 instead of an
            ' exception.
            If mlistSymbols Is Nothing Then
                NumSymbols = 0
                Exit Function
            End If
            NumSymbols = mlistSymbols.Count
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Function NumGroups() As Integer
        Dim sNativeStack As String = String.Empty
        Try
            ' Same Nothing-as-empty rule as NumSymbols, applied to mlistGroups.
            If mlistGroups Is Nothing Then
                NumGroups = 0
                Exit Function
            End If
            NumGroups = mlistGroups.Count
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows in the table named msName &amp; DATA_TABLE in the Jet database at msPath,
    ''' opening a new connection on every call.
    ''' </summary>
    Public Function NumAllDataFilters() As Integer
        Dim sNativeStack As String = String.Empty
        Try
            Dim sSQL As String

            ' Uses the Jet 4.0 OLE DB provider with Engine Type=5 and Mode=Share Deny None, so
            ' this connection does not lock other connections out of the file; msPath is appended
            ' last as the Data Source.
            Using con As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                con.Open()

                ' The table name goes through SQLFixup and is wrapped in square brackets, so names
                ' containing spaces still form a valid identifier.
                sSQL = "SELECT Count(*) FROM [" & SQLFixup(msName & DATA_TABLE) & "]"
                ' ExecuteScalar returns the Count(*) value as an object and CInt converts it; an
                ' empty table gives 0.
                NumAllDataFilters = CInt(con.ExecuteScalar(sSQL))
                ' Leaving from inside the Using block still disposes the connection. If the open
                ' or the query fails and the filter catches it, the function returns 0, the same
                ' result as an empty table.
                Exit Function

            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


End Class
