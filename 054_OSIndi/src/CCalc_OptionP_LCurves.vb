' Computes option profit/loss curves for a list of positions and exposes them to the host through
' the CCalculationsBase array interface. Calculate runs FindandPlotLines only when the settings
' are marked dirty. FindandPlotLines picks a daily data provider and a date span from the start
' date to the earliest option expiration. PlotLines then builds two 1000-point value tables with
' CalculateOutcome and asks CalculateCurveSet for each target position value: fixed loss, fixed
' profit, entry value and ATR-based percentage levels. GetSeeds turns each target into one or two
' seed prices, BackPropagate solves day by day for the underlying price that holds the position at
' that value, and CloseCurves joins a pair of seeds that run out together. Results live in
' moCurves and moTBOs, keyed by curve index, with names, target values and flags in parallel
' arrays; the setters of OptionCurveSettings and ParameterValue raise bDirty to force a rebuild.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

''' <summary>
''' One instance holds the settings, the IV adjustment parameter and the last computed set of
''' curves; the curves change only when Calculate runs with dirty settings.
''' </summary>
<ComClass(CCalc_OptionP_LCurves.ClassId, CCalc_OptionP_LCurves.InterfaceId)> _
Public NotInheritable Class CCalc_OptionP_LCurves
    Inherits EldeLin.CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' ComClass registers the class under this id; COM registration identifies the class by it.
    ''' </summary>
    Public Const ClassId As String = "52FA3447-49F3-4FC8-8EDF-E31020A26EA8"
    ''' <summary>
    ''' Interface id paired with ClassId in the ComClass attribute above.
    ''' </summary>
    Public Const InterfaceId As String = "6C5668EF-B332-43AE-8DC0-929BA414A140"

    ''' <summary>
    ''' Daily prices of each curve, keyed by curve index 0..n-1. Each array has nDays+1 entries
    ''' indexed by days before the end date, and -1 marks a day where no price was found.
    ''' </summary>
    Private moCurves As New SortedList(Of Integer, Single())
    ''' <summary>
    ''' TBO for each day of the matching moCurves entry, with the same key and the same indexing; -1
    ''' marks a day without a price.
    ''' </summary>
    Private moTBOs As New SortedList(Of Integer, Single())
    ''' <summary>
    ''' Target position value of each curve, indexed like the keys of moCurves; CalculateCurveSet
    ''' also checks it to skip a target that already has curves.
    ''' </summary>
    Private mafCurveValues() As Single
    ''' <summary>
    ''' Caption of each curve, returned by ArrayName.
    ''' </summary>
    Private masCurveNames() As String
    ''' <summary>
    ''' Per-curve flag read through BooleanValue indices 0..n-1; true for the fixed-level and entry
    ''' curves, false for the ATR levels.
    ''' </summary>
    Private mabBold() As Boolean
    ''' <summary>
    ''' Per-curve flag read through BooleanValue indices n..2n-1; it is true only for the second
    ''' round of ATR levels.
    ''' </summary>
    Private mabRTOnly() As Boolean

    ''' <summary>
    ''' Stored and returned by Term, and copied by Clone; the calculation itself does not read it.
    ''' </summary>
    Private mnTerm As EldeLin.enuTerm
    ''' <summary>
    ''' Positions, dates, fixed levels and label options. bDirty decides whether Calculate rebuilds
    ''' the curves, and FindandPlotLines and PlotLines write dEndDate, fPositionValueAtEntry and,
    ''' when it is zero, fStockPrice back into it.
    ''' </summary>
    Private mtSettings As EldeLin.TypeOptionCurvesInfo

    'RT parameters
    Private mfIVPercAdjustment As Single

    ''' <summary>
    ''' Fixed display name. Like the other getters here, a failure that FilterNativeException
    ''' accepts is logged and the getter returns its default value; any other exception propagates.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim errSource As String = String.Empty
            Try
                Name = "Option Profile/Loss Curves"
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the Name text, so the id is the same for every instance of this calculation.
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim errSource As String = String.Empty
            Try
                UniqueID = Name
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' lStartRec is ignored and the whole curve set is considered. FindandPlotLines returns at once
    ''' when the settings are not dirty, so repeated calls with unchanged settings reuse the stored
    ''' curves.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As EldeLin.COTDPBase, ByVal lStartRec As Integer)
        Dim errSource As String = String.Empty
        Try
            FindandPlotLines(oDP)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    ''' <summary>
    ''' The copy carries only the settings and the term. Its IV adjustment starts at 0, and it has
    ''' no curves until its own Calculate runs.
    ''' </summary>
    Public Overrides Function Clone() As EldeLin.CCalculationsBase
        Dim errSource As String = String.Empty
        Try
            Dim oNew As New CCalc_OptionP_LCurves
            With oNew
                .mtSettings = mtSettings
                .mnTerm = mnTerm
            End With
            Return oNew
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    ''' <summary>
    ''' Constant 1 for every instance.
    ''' </summary>
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim errSource As String = String.Empty
            Try
                UpdateOrder = 1
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The setter decides whether the curves must be rebuilt. It replaces the stored settings and
    ''' sets bDirty in four cases: on the first set; when a compared top-level field differs
    ''' (position count, start date, stock price, fixed loss/profit flags and levels, or multiplier
    ''' date); when the label justification differs; or when any position differs in symbol, type,
    ''' quantity, entry price, entry stock price or presence of a contract.
    ''' </summary>
    Public Overrides Property OptionCurveSettings() As EldeLin.TypeOptionCurvesInfo
        Get
            Dim errSource As String = String.Empty
            Try
                OptionCurveSettings = mtSettings
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal tSettings As EldeLin.TypeOptionCurvesInfo)
            ' On the first set mtSettings.colPositions is still Nothing, so the Else branch copies
            ' everything. Once a list is stored, tSettings.colPositions must not be Nothing,
            ' because its Count is read here.
            If mtSettings.colPositions IsNot Nothing AndAlso _
             mtSettings.colPositions.Count = tSettings.colPositions.Count AndAlso _
             mtSettings.dStartDate = tSettings.dStartDate AndAlso _
             mtSettings.fStockPrice = tSettings.fStockPrice AndAlso _
             mtSettings.bDrawFixedLoss = tSettings.bDrawFixedLoss AndAlso _
             mtSettings.fFixedLoss = tSettings.fFixedLoss AndAlso _
             mtSettings.bDrawFixedProfit = tSettings.bDrawFixedProfit AndAlso _
             mtSettings.fFixedProfit = tSettings.fFixedProfit AndAlso _
             mtSettings.dMultiplierDate = tSettings.dMultiplierDate Then
                ' A changed label justification on its own is enough to replace the settings and
                ' force a rebuild.
                If mtSettings.nOptionLabelJustify <> tSettings.nOptionLabelJustify Then
                    mtSettings = tSettings
                    mtSettings.bDirty = True
                    Exit Property
                End If
                ' Positions are compared pairwise by index, so the same positions in a different
                ' order count as a change.
                For i As Integer = 0 To mtSettings.colPositions.Count - 1
                    If mtSettings.colPositions(i).Symbol <> tSettings.colPositions(i).Symbol OrElse _
                                                            mtSettings.colPositions(i).SymbolType <> tSettings.colPositions(i).SymbolType OrElse _
                                                            mtSettings.colPositions(i).Quantity <> tSettings.colPositions(i).Quantity OrElse _
                                                            mtSettings.colPositions(i).EntryPrice <> tSettings.colPositions(i).EntryPrice OrElse _
                                                            mtSettings.colPositions(i).StockPriceAtEntry <> tSettings.colPositions(i).StockPriceAtEntry OrElse _
                                                            (mtSettings.colPositions(i).Contract Is Nothing) <> (tSettings.colPositions(i).Contract Is Nothing) Then
                        mtSettings = tSettings
                        mtSettings.bDirty = True
                        Exit Property
                    End If
                Next
                ' Nothing compared differs, so the stored settings are kept and other fields of
                ' tSettings are not copied; only a pending bDirty request is carried over.
                If tSettings.bDirty Then mtSettings.bDirty = True
            Else
                mtSettings = tSettings
                mtSettings.bDirty = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Term is only stored here; Clone copies it.
    ''' </summary>
    Public Overrides Property Term() As EldeLin.enuTerm
        Get
            Dim errSource As String = String.Empty
            Try
                Term = mnTerm
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal nTerm As EldeLin.enuTerm)
            mnTerm = nTerm
        End Set
    End Property

    ''' <summary>
    ''' One parameter, index 0, the percent IV adjustment.
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim errSource As String = String.Empty
            Try
                NumParameters = 1
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Index 0 is the only valid index; any other index throws ArgumentException, which the catch
    ''' logs only when FilterNativeException accepts it.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim errSource As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ParameterName = "Percent IV Adjustment"
                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The stored value reaches the calculation as fIVMultiplier. It feeds the expiration-side
    ''' value table, the fixed-profit and ATR levels, and every daily price search in BackPropagate.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim errSource As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ParameterValue = mfIVPercAdjustment
                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal fPercAdjustment As Single)
            Select Case nIndex
                Case 0
                    ' Values below -1 are clamped, so -1.5 is stored as -1.
                    If fPercAdjustment < -1 Then fPercAdjustment = -1
                    ' Only a real change marks the settings dirty, so setting the same value again
                    ' does not trigger a rebuild.
                    If mfIVPercAdjustment <> fPercAdjustment Then mtSettings.bDirty = True
                    mfIVPercAdjustment = fPercAdjustment
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Default for index 0 is 0, meaning no IV adjustment.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim errSource As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ParameterValueDefault = 0
                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts price curves only. The TBO arrays are reached through ArraySingleData at indices
    ''' NumArrays and above, but they are not counted here.
    ''' </summary>
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim errSource As String = String.Empty
            Try
                NumArrays = moCurves.Count
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads masCurveNames directly, so an index outside 0..NumArrays-1 raises an index error.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim errSource As String = String.Empty
            Try
                ArrayName = masCurveNames(nArrayIndex)
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Length of the stored price array; for every curve of one calculation this is nDays+1.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim errSource As String = String.Empty
            Try
                ArrayNumRec = moCurves(nArrayIndex).Length
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Every array exposed here holds Single values, whatever the index.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As EldeLin.CCalculationsBase.enumCalculationArrayType
        Dim errSource As String = String.Empty
        Try
            ArrayType = enumCalculationArrayType.cat_Single
            Exit Function
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    ''' <summary>
    ''' Indices below moCurves.Count return price curves. Indices from Count upward return the TBO
    ''' array of curve index-Count; with 4 curves, index 6 returns the TBOs of curve 2.
    ''' </summary>
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim errSource As String = String.Empty
        Try
            Dim afCurve As Single()
            If nArrayIndex < moCurves.Count Then
                afCurve = moCurves(nArrayIndex)
            Else
                afCurve = moTBOs(nArrayIndex - moCurves.Count)
            End If
            ' The stored array is indexed by days before the end date. A reversed copy is
            ' returned, so element 0 is the earliest day and the stored curve is left untouched.
            Dim afRet As Single() = afCurve.Clone
            Array.Reverse(afRet)
            ArraySingleData = afRet
            Exit Function
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    ''' <summary>
    ''' Always throws, because only Calculate produces the curves.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim errSource As String = String.Empty
        Try
            'Curves cannot be set.  They are readonly.
            Throw New InvalidOperationException("Curves cannot be set!")
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    ''' <summary>
    ''' Both the getter and the setter refuse per-record access; callers read whole curves through
    ''' ArraySingleData.
    ''' </summary>
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim errSource As String = String.Empty
            Try
                'Curves cannot be set.  They are readonly.
                Throw New InvalidOperationException("Curves cannot be set!")
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Single)
            'Curves cannot be set.  They are readonly.
            Throw New InvalidOperationException("Curves cannot be set!")
        End Set
    End Property

    ''' <summary>
    ''' Target position value of the curve at nIndex, as stored by CalculateCurveSetEx.
    ''' </summary>
    Public Function OptionCurveValue(ByVal nIndex As Integer) As Single
        Dim errSource As String = String.Empty
        Try
            Return mafCurveValues(nIndex)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function
    ''' <summary>
    ''' Returns the internal array itself, not a copy, so writes by a caller change the values that
    ''' the duplicate-target check in CalculateCurveSet compares against.
    ''' </summary>
    Public Overrides ReadOnly Property OptionCurvesValues() As Single()
        Get
            Dim errSource As String = String.Empty
            Try
                Return mafCurveValues
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This member and the others below that raise the same COM error are not supported by this
    ''' calculation. Their getter paths log the error when FilterNativeException accepts it and
    ''' return default values.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
            Return Nothing
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim errSource As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As EldeLin.tTrendLine
        Get
            Dim errSource As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Index i below the curve count returns mabBold(i); larger indices return mabRTOnly(i -
    ''' count). With 5 curves, index 7 is the RT-only flag of curve 2. The setter is not supported.
    ''' </summary>
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim errSource As String = String.Empty
            Try
                If nParam < mabBold.Length Then
                    BooleanValue = mabBold(nParam)
                Else
                    BooleanValue = mabRTOnly(nParam - mabBold.Length)
                End If

                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Index 0 returns the start date. Any other index returns the end date that FindandPlotLines
    ''' derived from the earliest option expiration.
    ''' </summary>
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim errSource As String = String.Empty
            Try
                If nParam = 0 Then
                    DateValue = mtSettings.dStartDate
                Else
                    DateValue = mtSettings.dEndDate
                End If
                Exit Property
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
            Return Nothing
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim errSource As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim errSource As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim errSource As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim errSource As String = String.Empty
            Try
                Err.Raise(&H80004001)
                Return ""
            Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
                LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Releases the curve storage by clearing and dropping both lists and the value and name
    ''' arrays; the bold and RT-only flag arrays are left as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim errSource As String = String.Empty
        Try

            ' Indexes moTBOs with the same keys as moCurves, relying on both lists holding the
            ' keys 0..n-1 together.
            For i As Integer = 0 To moCurves.Count - 1
                moCurves(i) = Nothing
                moTBOs(i) = Nothing
            Next
            moCurves.Clear()
            moCurves = Nothing
            moTBOs.Clear()
            moTBOs = Nothing
            mafCurveValues = Nothing
            masCurveNames = Nothing
        Catch exception As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, errSource)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & errSource)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the inputs for PlotLines and returns True when the curves are up to date. It
    ''' returns False, leaving bDirty set so the next Calculate tries again, when there are no
    ''' positions or the end date falls before the start date; in both cases the curve lists have
    ''' already been emptied.
    ''' </summary>
    Private Function FindandPlotLines(ByVal oDP As EldeLin.COTDPBase) As Boolean

        Dim colPositions As List(Of EldeLin.CPositionInfo) = mtSettings.colPositions
        Dim afPrice() As Single = {}
        Dim dPriceNearestExp As Date
        Dim dMaxExpDate As Date = #1/1/1970#
        Dim lCurves As Integer
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim oDPD As EldeLin.COTDPBase

        ' Clean settings keep the existing curves.
        If Not mtSettings.bDirty Then Return True
        ' The search works in daily bars. Any other periodicity, or a compression other than 1, is
        ' mapped to a daily provider, and the record indices below refer to that provider.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily OrElse oDP.Compression <> 1 Then
            oDPD = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
        Else
            oDPD = oDP
        End If

        ' New lists replace the old ones. The per-curve arrays are zeroed here and resized again
        ' as CalculateCurveSetEx adds curves from index 0.
        moCurves = New SortedList(Of Integer, Single())
        moTBOs = New SortedList(Of Integer, Single())
        If mafCurveValues IsNot Nothing Then Array.Clear(mafCurveValues, 0, mafCurveValues.Length)
        If masCurveNames IsNot Nothing Then Array.Clear(masCurveNames, 0, masCurveNames.Length)

        If colPositions Is Nothing Then Return False

        ' dMaxExpDate ends up holding the earliest option expiration: the first option sets it and
        ' any earlier expiration replaces it. Non-option positions are ignored.
        For i As Integer = 0 To colPositions.Count - 1
            If colPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                If dMaxExpDate = #1/1/1970# OrElse colPositions(i).Contract.ExpirationDate < dMaxExpDate Then _
                 dMaxExpDate = colPositions(i).Contract.ExpirationDate
            End If
        Next
        ' With no options in the list, the end date becomes one month after the last daily bar.
        If dMaxExpDate = #1/1/1970# Then dMaxExpDate = oDPD.Date(oDPD.NumRec - 1).AddMonths(1)
        mtSettings.dEndDate = dMaxExpDate
        ' An end date before the start date leaves no days to plot.
        If mtSettings.dEndDate < mtSettings.dStartDate Then Return False

        'Find start/end record in daily dp.
        nStartRec = oDPD.FindRecordByDate(mtSettings.dStartDate)
        ' The start record is the daily bar of the start date, and the end record is the bar for
        ' the current time. Later steps add a day count to the start record and cap the result at
        ' this end record.
        nEndRec = oDPD.FindRecordByDate(OSUtility.modUtilityMain.goGlobals.OT_Now)
        mtSettings.fPositionValueAtEntry = CTradeStats.PositionValueAtEntry(colPositions)
        ' dPriceNearestExp is still the default date here. CalculateOutcome fills PlotLines' copy
        ' with the earliest expiration before any curve uses it.
        PlotLines(oDP, oDPD, _
         colPositions, mtSettings.fPositionValueAtEntry, _
         dPriceNearestExp, mfIVPercAdjustment, mtSettings.dMultiplierDate, _
         mtSettings.fStockPrice, mtSettings.dStartDate, nStartRec, nEndRec, lCurves)
        ' Cleared only here, so the early False returns above leave the settings dirty.
        mtSettings.bDirty = False
        Return True
    End Function

    ''' <summary>
    ''' Builds every curve set for one calculation. It first makes two value tables over the same
    ''' 1000-point price grid: one at the current bar without IV adjustment, used by forward
    ''' entry-side seeds, and one at the earliest expiration with the adjustment, used by backward
    ''' seeds. It then adds the fixed loss and fixed profit curves when enabled, the entry value
    ''' curve, and two rounds of ATR percentage levels. nCurves counts curves across all of these
    ''' calls.
    ''' </summary>
    Private Sub PlotLines(ByVal oDP As EldeLin.COTDPBase, ByVal oDailyDP As EldeLin.COTDPBase, _
     ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fPositionValueAtEntry As Single, _
     ByVal dMinExpDate As Date, ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, _
     ByVal fStockPriceAtEntry As Single, ByVal dEntryDate As Date, _
     ByVal nDailyDPRec As Integer, ByVal nCurrentRec As Integer, _
     ByRef nCurves As Integer)
        ' fMaxPrice and fMinPrice are used only as the ATR multipliers of the two PlotLinesATR
        ' rounds.
        Dim fMaxPrice As Single = 5
        Dim fMinPrice As Single = 0.1
        ' Day count including both ends; a start on the 1st and an end on the 30th of a month
        ' gives 30.
        Dim nDays As Integer = (mtSettings.dEndDate - mtSettings.dStartDate).Days + 1

        Dim fMargin As Single
        Dim nNumShares As Integer
        Dim afPriceATRUp() As Single
        Dim afOptionValueAtEntryATRUp() As Single
        Dim afOptionValueAtMinExpirationATRUp() As Single
        Dim fErrorAtEntry As Single
        Dim bRTOnly As Boolean = Not OSUtility.modUtilityMain.goGlobals.Mode = enuMode.LAB_MODE
        Dim fBidAskSpread As Single
        Dim fATR As Single
        Dim dTickSize As Double

        ' Margin is the divisor for every percentage, so without a positive margin no curves are
        ' produced.
        fMargin = CTradeStats.Margin(colPositions, 1)
        If fMargin <= 0 Then Exit Sub
        ' ATR is read at the start-date bar and scales the ATR levels.
        fATR = oDailyDP.ATR(nDailyDPRec)
        dTickSize = oDailyDP.TickSize
        ' A provider without a tick size falls back to 0.01 for the price searches.
        If dTickSize = 0 Then dTickSize = 0.01

        ' Smallest absolute quantity among the positions; captions divide the dollar gain by it.
        ' Quantities 200 and -100 give 100.
        nNumShares = Math.Abs(colPositions(0).Quantity)
        For i As Integer = 1 To colPositions.Count - 1
            If Math.Abs(colPositions(i).Quantity) < nNumShares Then nNumShares = Math.Abs(colPositions(i).Quantity)
        Next

        ' Both stay 0 for every curve of this calculation, so the price searches run with no error
        ' band and no spread.
        fErrorAtEntry = 0
        fBidAskSpread = 0

        ' A zero stock price in the settings is replaced by the last daily close, and that close
        ' is stored back.
        If mtSettings.fStockPrice = 0 AndAlso oDailyDP IsNot Nothing Then mtSettings.fStockPrice = oDailyDP.Close(oDailyDP.NumRec - 1)

        ' Current-bar table: position values with no IV adjustment across the price grid, used to
        ' seed curves that run forward from the entry side.
        CalculateOutcome(colPositions, True, oDailyDP, mtSettings.fStockPrice, mtSettings.fCommissionPerContract, fBidAskSpread, nDays, nDailyDPRec, _
         nCurrentRec, fIVMultiplier, dMultiplierDate, dMinExpDate, afPriceATRUp, afOptionValueAtEntryATRUp)

        ' Expiration table: values at the earliest expiration with the IV adjustment, used to seed
        ' backward curves. This call rebuilds afPriceATRUp from the same underlying price and
        ' strikes, so the grid matches the first table.
        CalculateOutcome(colPositions, False, oDailyDP, mtSettings.fStockPrice, mtSettings.fCommissionPerContract, fBidAskSpread, nDays, nDailyDPRec, _
         nCurrentRec, fIVMultiplier, dMultiplierDate, dMinExpDate, afPriceATRUp, afOptionValueAtMinExpirationATRUp)

        'Plot the Fixed Percentage Lines
        Dim fPercGain As Single 'percent
        Dim fGainLoss As Single 'dollars
        Dim fLevelValue As Single
        ' The fixed loss level is the position value at the fixed loss price on the start-date
        ' bar, without IV adjustment. Passing that price as fStrikePrice makes GetSeeds use it as
        ' the only seed, and the curve runs forward.
        If mtSettings.bDrawFixedLoss Then
            fLevelValue = CTradeStats.PositionValueWithIV(colPositions, nDailyDPRec, 0, oDailyDP.Date(nDailyDPRec), _
             oDailyDP.Date(nDailyDPRec), dMultiplierDate, oDailyDP.Close(nDailyDPRec), mtSettings.fFixedLoss, mtSettings.fCommissionPerContract)
            fGainLoss = fLevelValue - fPositionValueAtEntry
            fPercGain = 100 * fGainLoss / fMargin
            CalculateCurveSet(TL("FL: %1", CurveCaption(fPercGain, "0.0", fGainLoss / nNumShares, fGainLoss)), fLevelValue, oDP, fPositionValueAtEntry, afPriceATRUp, afOptionValueAtEntryATRUp, _
             afOptionValueAtMinExpirationATRUp, fIVMultiplier, mtSettings.fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDailyDPRec, nCurrentRec, dTickSize, mtSettings.fFixedLoss, True, True, False, nCurves)
        End If
        ' Built like the fixed loss level, but valued with the IV adjustment.
        If mtSettings.bDrawFixedProfit Then
            fLevelValue = CTradeStats.PositionValueWithIV(colPositions, nDailyDPRec, fIVMultiplier, oDailyDP.Date(nDailyDPRec), _
             oDailyDP.Date(nDailyDPRec), dMultiplierDate, oDailyDP.Close(nDailyDPRec), mtSettings.fFixedProfit, mtSettings.fCommissionPerContract)
            fGainLoss = fLevelValue - fPositionValueAtEntry
            fPercGain = 100 * fGainLoss / fMargin
            CalculateCurveSet(TL("FP: %1", CurveCaption(fPercGain, "0.0", fGainLoss / nNumShares, fGainLoss)), fLevelValue, oDP, fPositionValueAtEntry, afPriceATRUp, afOptionValueAtEntryATRUp, _
             afOptionValueAtMinExpirationATRUp, fIVMultiplier, mtSettings.fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDailyDPRec, nCurrentRec, dTickSize, mtSettings.fFixedProfit, True, True, False, nCurves)
        End If
        'always draw entry value curve.
        CalculateCurveSet("0%", fPositionValueAtEntry, oDP, fPositionValueAtEntry, afPriceATRUp, afOptionValueAtEntryATRUp, _
         afOptionValueAtMinExpirationATRUp, fIVMultiplier, mtSettings.fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDailyDPRec, nCurrentRec, dTickSize, 0, False, True, False, nCurves)

        ' First ATR round: levels spread over the value change for a move of 5 ATR in the
        ' underlying.
        PlotLinesATR(oDP, oDailyDP, _
         colPositions, fPositionValueAtEntry, _
         dMinExpDate, fIVMultiplier, fStockPriceAtEntry, dEntryDate, nDailyDPRec, nCurrentRec, _
         fMargin, nNumShares, fATR, fMaxPrice, afPriceATRUp, afOptionValueAtEntryATRUp, afOptionValueAtMinExpirationATRUp, _
         fErrorAtEntry, fBidAskSpread, dTickSize, False, nCurves)

        ' Second round with a 0.1 ATR move gives finer levels, and these curves carry the RT-only
        ' flag. Levels equal to earlier targets are skipped by CalculateCurveSet.
        PlotLinesATR(oDP, oDailyDP, _
         colPositions, fPositionValueAtEntry, _
         dMinExpDate, fIVMultiplier, fStockPriceAtEntry, dEntryDate, nDailyDPRec, nCurrentRec, _
         fMargin, nNumShares, fATR, fMinPrice, afPriceATRUp, afOptionValueAtEntryATRUp, afOptionValueAtMinExpirationATRUp, _
         fErrorAtEntry, fBidAskSpread, dTickSize, True, nCurves)

    End Sub
    ''' <summary>
    ''' Turns an ATR move into evenly spaced percentage-of-margin levels and adds a backward curve
    ''' set for each one. Position values at the close plus and minus fATR*ATRRange on the start
    ''' date give two percentages. The larger magnitude M sets a symmetric range -M..+M, and
    ''' DeterminePriceFormat rounds its step to 2, 5 or 10 times a power of ten.
    ''' </summary>
    Private Sub PlotLinesATR(ByVal oDP As EldeLin.COTDPBase, ByVal oDailyDP As EldeLin.COTDPBase, _
     ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fPositionValueAtEntry As Single, _
     ByVal dMinExpDate As Date, ByVal fIVMultiplier As Single, ByVal fStockPriceAtEntry As Single, ByVal dEntryDate As Date, _
     ByVal nDailyDPRec As Integer, ByVal nCurrentRec As Integer, _
     ByVal fMargin As Single, ByVal nNumShares As Integer, ByVal fATR As Single, ByVal ATRRange As Single, _
     ByVal afPrice() As Single, ByVal afOptionValuesAtEntry() As Single, ByVal afOptionValuesAtMinExpiration() As Single, _
     ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal dTickSize As Double, _
     ByVal bRTOnly As Boolean, ByRef nCurves As Integer)
        Dim fGainLoss As Single 'dollars
        Dim fLevelValue As Single
        Dim fLevelValueAtEntry As Single
        Dim fPercGain As Single 'percent
        Dim fPercLoss As Single
        Dim fPercDiff As Single
        Dim fPerc As Single
        Dim sPriceFormat As String
        Dim bIsRT As Boolean = Not OSUtility.modUtilityMain.goGlobals.Mode = enuMode.LAB_MODE

        'Plot the ATR stop/target lines.
        fLevelValueAtEntry = CTradeStats.PositionValueWithIV(colPositions, nDailyDPRec, fIVMultiplier, mtSettings.dStartDate, mtSettings.dStartDate, mtSettings.dMultiplierDate, oDailyDP.Close(nDailyDPRec), oDailyDP.Close(nDailyDPRec) + fATR * ATRRange, mtSettings.fCommissionPerContract)
        ' Percent of margin gained or lost if the underlying rises by the ATR move.
        fPercLoss = 100 * (fLevelValueAtEntry - fPositionValueAtEntry) / fMargin
        'Get the min % gain to the max % loss
        fLevelValueAtEntry = CTradeStats.PositionValueWithIV(colPositions, nDailyDPRec, fIVMultiplier, mtSettings.dStartDate, mtSettings.dStartDate, mtSettings.dMultiplierDate, oDailyDP.Close(nDailyDPRec), oDailyDP.Close(nDailyDPRec) - fATR * ATRRange, mtSettings.fCommissionPerContract)

        ' The same percentage for the matching move downward.
        fPercGain = 100 * (fLevelValueAtEntry - fPositionValueAtEntry) / fMargin
        ' Keeps only the larger magnitude, so the levels are symmetric around zero; +12 and -30
        ' give fPercLoss 30 and fPercGain -30.
        If Math.Abs(fPercLoss) > Math.Abs(fPercGain) Then
            fPercLoss = Math.Abs(fPercLoss)
            fPercGain = -fPercLoss
        Else
            fPercGain = -Math.Abs(fPercGain)
            fPercLoss = -fPercGain
        End If

        'Don't worry about making a curve at break even.  Show nice round numbers.
        fPercDiff = (fPercLoss - fPercGain) / 11.0F
        ' The range is split into 11 steps, and that step is rounded in place up to a 2, 5 or 10
        ' step. With M=30, 60/11≈5.45 becomes 10 with format "0".
        sPriceFormat = DeterminePriceFormat(fPercLoss, fPercDiff)
        ' Starts at the largest step multiple not above M; 10*Fix(30/10) gives 30.
        fPerc = fPercDiff * Fix(fPercLoss / fPercDiff)
        ' True only for a positive step, which keeps the loop below from running on a zero or
        ' invalid step.
        If fPerc - fPercDiff < fPerc Then
            ' Walks down one step at a time until it passes -M. With M=30 and step 10 it visits
            ' 30, 20, 10, 0, -10 and -20, then stops at -30 because -32.5 is not above -30.
            While fPerc - fPercDiff / 4 > fPercGain
                ' The zero level is skipped, since its target would be the entry value already
                ' used by the entry curve in PlotLines.
                If Math.Abs(fPerc) > fPercDiff / 4 Then
                    ' Level in dollars relative to entry; 20% of a 5000 margin puts the target
                    ' 1000 above the entry value.
                    fGainLoss = fMargin * (fPerc / 100)
                    fLevelValue = fPositionValueAtEntry + fGainLoss
                    CalculateCurveSet(CurveCaption(fPerc, sPriceFormat, fGainLoss / nNumShares, fGainLoss), fLevelValue, oDP, fPositionValueAtEntry, afPrice, afOptionValuesAtEntry, _
                     afOptionValuesAtMinExpiration, fIVMultiplier, mtSettings.fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDailyDPRec, nCurrentRec, dTickSize, _
                     0, False, False, bRTOnly, nCurves)
                End If
                fPerc = fPerc - fPercDiff
            End While
        End If
    End Sub

    ''' <summary>
    ''' Builds the label from the parts enabled in mtSettings, in the order percent, per-share
    ''' amount, total amount. The percent appears when bLabelPercGain is set or when neither other
    ''' part is enabled, so at least one part is always shown. With percent and total enabled, 12.34
    ''' in format "0.0" and a total of 617 give "12.3%, " followed by the currency text of 617.
    ''' </summary>
    Private Function CurveCaption(ByVal fPercGain As Single, ByVal sFormat As String, ByVal fGainLoss As Single, ByVal fTotalGainLoss As Single) As String
        'Turn the given information with the options from the mtSettings into a label
        Dim s As String = ""

        'If we are showing percent gain, or
        'If we have no options on to show...then (fix for 1.1.56)
        If mtSettings.bLabelPercGain OrElse (Not mtSettings.bLabelPoints AndAlso Not mtSettings.bLabelTotalGain) Then
            s = Format(fPercGain, sFormat) & "%, "
        End If
        'If we are showing points gained total, or
        If mtSettings.bLabelPoints Then
            s = s & Format(fGainLoss, "currency") & ", "
        End If
        'If we are showing the total gain
        If mtSettings.bLabelTotalGain Then
            s = s & Format(fTotalGainLoss, "currency") & ", "
        End If
        'Now remove the ending ", "
        s = s.Trim
        ' After Trim the comma is the last character, and dropping one character removes it.
        s = s.Substring(0, s.Length - 1)

        Return s
    End Function


    ''' <summary>
    ''' Adds the curves for one target value unless that value is already stored. Backward sets
    ''' (bForward False) are tried first from the expiration table. The forward run from the
    ''' current-bar table happens when it is requested, or when no backward seed survived the whole
    ''' span.
    ''' </summary>
    Private Sub CalculateCurveSet(ByVal sName As String, ByVal fTargetValue As Single, _
         ByVal oDP As EldeLin.COTDPBase, ByVal fPositionValueAtEntry As Single, _
         ByVal afPrice() As Single, ByVal afPositionValuesAtEntry() As Single, ByVal afPositionValuesAtMinExpiration() As Single, ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
         ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
         ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, ByVal fStrikePrice As Single, _
         ByVal bForward As Boolean, ByVal bBold As Boolean, ByVal bRTOnly As Boolean, ByRef nCurves As Integer)

        ' A zero target becomes 0.1% of the entry value; an entry value of 2000 gives a target of
        ' 2.
        If fTargetValue = 0 Then fTargetValue = fPositionValueAtEntry * 0.001F
        Dim bSeedGood As Boolean
        'Don't add if it already is there.
        If mafCurveValues IsNot Nothing Then
            ' Exact Single comparison, so a target repeated by another level, such as an ATR level
            ' equal to an earlier one, adds nothing.
            For i As Integer = 0 To mafCurveValues.Length - 1
                If mafCurveValues(i) = fTargetValue Then Exit Sub
            Next
        End If
        'Add curves to the end of the existing curves..
        If Not bForward Then
            ' Backward runs are given the expiration-side table.
            bSeedGood = CalculateCurveSetEx(sName, fTargetValue, oDP, fPositionValueAtEntry, afPrice, afPositionValuesAtMinExpiration, fIVMultiplier, fCommissionPerContract, _
             fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, fStrikePrice, bForward, bBold, bRTOnly, nCurves)
        End If
        ' Failed backward runs leave their curves in the lists, marked -1. The forward run appends
        ' its new curves after them.
        If bForward OrElse Not bSeedGood Then
            'If we are doing backwards calculations,
            'We only add the forward curves if the backwards are completely unsuccessful
            CalculateCurveSetEx(sName, fTargetValue, oDP, fPositionValueAtEntry, afPrice, afPositionValuesAtEntry, fIVMultiplier, fCommissionPerContract, _
             fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, fStrikePrice, True, bBold, bRTOnly, nCurves)
        End If
    End Sub

    ''' <summary>
    ''' Seeds one target value and builds one curve per seed. Each curve gets nDays+1 slots indexed
    ''' by days before the end date: a forward run starts at index nDays and walks down to 0, and a
    ''' backward run starts at 0 and walks up. Returns True when at least one seed propagated
    ''' without a gap, and False when GetSeeds found none or every seed broke off.
    ''' </summary>
    Private Function CalculateCurveSetEx(ByVal sName As String, ByVal fTargetValue As Single, _
         ByVal oDP As EldeLin.COTDPBase, ByVal fPositionValueAtEntry As Single, _
         ByVal afPrice() As Single, ByVal afPositionValues() As Single, ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
         ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
         ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, ByVal fStrikePrice As Single, _
         ByVal bForward As Boolean, ByVal bBold As Boolean, ByVal bRTOnly As Boolean, ByRef nCurves As Integer) As Boolean

        ' Calendar-day span of the plot, by date only, matching the nDays used by PlotLines.
        Dim nDays As Integer = (mtSettings.dEndDate.Date - mtSettings.dStartDate.Date).Days + 1
        ' Days from the start bar's date to the end date, used to scale the error band in
        ' BackPropagate.
        Dim nExpDays As Integer = (mtSettings.dEndDate.Date - oDP.Date(nDPRec).Date).Days + 1
        Dim afSeeds() As Single
        Dim afStarts() As Single = New Single(nDays) {}  'never forget that if we generate it forward, then we must have buffer space out one extra. (length = last subscript + 1 (array length)))
        Dim afTBOs() As Single = New Single(nDays) {}
        Dim nStartPeriod As Integer = 0
        Dim nStartCurve As Integer
        Dim bSeedGood As Boolean
        Dim bBackpropagateSuccess As Boolean

        ' When there is no seed, no curves are reserved for this target.
        If Not GetSeeds(fTargetValue, afPositionValues, afPrice, fStrikePrice, afSeeds) Then Return False

        ' Curve indices nStartCurve..nCurves-1 belong to this target. nCurves is ByRef, so the
        ' next call continues after them.
        nStartCurve = nCurves
        nCurves = nCurves + afSeeds.Length

        ' The four parallel arrays grow together, so a curve index is valid in all of them.
        ReDim Preserve mafCurveValues(nCurves - 1)
        ReDim Preserve masCurveNames(nCurves - 1)
        ReDim Preserve mabBold(nCurves - 1)
        ReDim Preserve mabRTOnly(nCurves - 1)

        For nSeedI As Integer = 0 To afSeeds.Length - 1
            afStarts = New Single(nDays) {}
            afTBOs = New Single(nDays) {}

            ' The seed is placed at the entry end (index nDays) for forward runs and at the
            ' expiration end (index 0) for backward runs; all other slots start at 0.
            afStarts(TIIf(bForward, nDays, 0)) = afSeeds(nSeedI)
            masCurveNames(nStartCurve + nSeedI) = sName
            mafCurveValues(nStartCurve + nSeedI) = fTargetValue
            mabBold(nStartCurve + nSeedI) = bBold
            mabRTOnly(nStartCurve + nSeedI) = bRTOnly
            ' Added before propagation so BackPropagate can fetch the arrays by curve index and
            ' fill them in place.
            moCurves.Add(nStartCurve + nSeedI, afStarts)
            moTBOs.Add(nStartCurve + nSeedI, afTBOs)

            ' Each seed starts good. BackPropagate clears this on the first day it cannot solve,
            ' and every later day of that curve is then marked -1.
            bSeedGood = True
            ' Runs nDays+1 times over every index, seed slot included, from the seed end to the
            ' other end.
            For nStartPeriod = TIIf(bForward, nDays, 0) To TIIf(bForward, 0, nDays) Step TIIf(bForward, -1, 1)
                BackPropagate(oDP, nStartCurve + nSeedI, fTargetValue, nStartPeriod, nDays, nExpDays, _
                  afPrice, afPositionValues, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, nCurrentRec, dTickSize, _
                  afPrice(0), afPrice(afPrice.Length - 1), bForward, bSeedGood)
            Next
            ' A single seed that reaches the far end counts as success for the whole target.
            bBackpropagateSuccess = bBackpropagateSuccess Or bSeedGood
        Next

        ' Has an effect only on daily or minute charts with exactly two seeds.
        CloseCurves(oDP, nDPRec, nStartCurve, afSeeds.Length, bForward)

        Return bBackpropagateSuccess

    End Function

    ''' <summary>
    ''' Solves one day of one curve. It finds the underlying price at which the positions are worth
    ''' fTargetValue on the date nDaysBeforeExpiration days before the end date, and stores it with
    ''' the TBO for the end of that day. Search bounds come from the price grid on the seed day and
    ''' from the already solved neighbouring days otherwise. A failure marks the day -1 and clears
    ''' bSeedGood for the rest of the curve.
    ''' </summary>
    Private Sub BackPropagate(ByVal oDP As EldeLin.COTDPBase, ByVal nCurve As Integer, ByVal fTargetValue As Single, _
     ByVal nDaysBeforeExpiration As Integer, ByVal nNumDays As Integer, ByVal nErrorDaysBeforeExpiration As Integer, _
     ByVal afPrice() As Single, ByVal afPositionValues() As Single, ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
     ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, _
     ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, ByVal dTickSize As Double, _
     ByVal fMinPrice As Single, ByVal fMaxPrice As Single, ByVal bForward As Boolean, ByRef bSeedGood As Boolean)

        ' Index 0 is the end date itself, and index k is k calendar days earlier.
        Dim dDateAtBarOutEx As Date = mtSettings.dEndDate.AddDays(-nDaysBeforeExpiration)
        Dim afStarts() As Single
        Dim afTBOs() As Single
        Dim fBackanchorPrice As Single
        Dim fPriceDelta As Single
        Dim nOriginalRec As Integer
        Dim fError As Single
        Dim fLowBound, fHighBound As Single
        Dim fPrice As Single
        Dim nCurrentNewton As Integer
        Dim bFound As Boolean

        ' Points toward the neighbour that was already solved: forward runs solve higher indices
        ' first, backward runs lower ones.
        Dim nDirection As Integer = TIIf(bForward, -1, 1)
        afStarts = moCurves(nCurve)
        afTBOs = moTBOs(nCurve)

        ' Once a seed has failed, the remaining days are marked -1 without searching.
        If Not bSeedGood Then
            afTBOs(nDaysBeforeExpiration) = -1
            afStarts(nDaysBeforeExpiration) = -1
            Exit Sub
        End If
        Dim nOffsetBetweenPDPandBDP As Integer
        nOffsetBetweenPDPandBDP = nCurrentRec - nDPRec
        'First property of seed values, they will go beyond 0 DTE.
        'If that is the case we do not need to force them to go to the date limit, just limit them on the board.
        nDPRec = nDPRec + (nNumDays - nDaysBeforeExpiration)
        ' The record for this day is the start record plus the days elapsed since the start of the
        ' span, capped at the current record. With start 100, 30 days and index 10 this gives 120,
        ' or 115 if the current record is 115.
        If nDPRec >= nCurrentRec Then nDPRec = nCurrentRec
        ' The error band is scaled by the share of days left. PlotLines passes fErrorAtEntry as 0,
        ' so the band is 0 for its curves.
        fError = fErrorAtEntry * nDaysBeforeExpiration / nErrorDaysBeforeExpiration

        ' Attempt counter; each failed attempt doubles the search window.
        nCurrentNewton = 0

        With Me
            Do
                ' On the seed day, the stored seed is bracketed by its two neighbours in the price
                ' grid.
                If nDaysBeforeExpiration = TIIf(bForward, nNumDays, 0) Then   'Backwards, we only will go to my starting price caluclated from my forward calculations
                    'UPDATE 1.1.34, we must search the whole array, even if we have outbounds on the day before, a backwards run might find a seed here.
                    fBackanchorPrice = afStarts(nDaysBeforeExpiration)

                    ' Array.BinarySearch returns the bitwise complement of the next larger
                    ' element's index when the value is missing; Xor -1 undoes that and gives the
                    ' insertion index.
                    nOriginalRec = Array.BinarySearch(afPrice, afStarts(nDaysBeforeExpiration))
                    If nOriginalRec < 0 Then nOriginalRec = nOriginalRec Xor -1
                    ' The seed needs a grid point on each side. At either end of the grid, or past
                    ' it, the whole curve is given up.
                    If nOriginalRec > 0 AndAlso nOriginalRec < afPrice.Length - 1 Then
                        'I need to get lower/upper bounds around this point for searching

                        fLowBound = afPrice(nOriginalRec - 1)
                        fHighBound = afPrice(nOriginalRec + 1)
                    Else
                        'Start point is OUT OF BOUNDS!
                        'Killing the entire curve
                        bSeedGood = False
                        'UPDATE 1.1.34, mark this point bad.
                        afTBOs(nDaysBeforeExpiration) = -1
                        afStarts(nDaysBeforeExpiration) = -1
                        Exit Sub
                    End If
                Else
                    'Look for the seed in this day
                    'faster search, set the seed to start where the next day ended. - the prev days delta.
                    'Start search range at 0.1% and double it with every failed iteration.
                    If nDaysBeforeExpiration = TIIf(bForward, nNumDays - 1, 1) Then
                        ' The day next to the seed starts from the seed price itself.
                        fBackanchorPrice = afStarts(nDaysBeforeExpiration - 1 * nDirection)
                    Else
                        ' Later days extrapolate the last step linearly; a last solved price of
                        ' 49.5, with 50 the day before it, gives an anchor of 49.
                        fBackanchorPrice = afStarts(nDaysBeforeExpiration - 1 * nDirection) + _
                         (afStarts(nDaysBeforeExpiration - 1 * nDirection) - afStarts(nDaysBeforeExpiration - 2 * nDirection))
                    End If
                    ' The window half-width is 0.1% of the anchor, doubled on each attempt. An
                    ' anchor of 50 gives 0.05, then 0.1 and 0.2, up to 51.2 on attempt 10.
                    fPriceDelta = fBackanchorPrice * 0.001F * CSng(2 ^ nCurrentNewton)
                    fLowBound = fBackanchorPrice - fPriceDelta
                    fHighBound = fBackanchorPrice + fPriceDelta
                    ' The lower bound never goes below 0.01.
                    If fLowBound < 0.01 Then fLowBound = 0.01
                End If

                ' The search values the positions on dDateAtBarOutEx, using the date and close of
                ' bar nDPRec. RT mode is passed as not lab mode.
                bFound = CTradeStats.PositionValueToPriceBinSearch(mtSettings.colPositions, fTargetValue, _
                 fIVMultiplier, fCommissionPerContract, fError, fBidAskSpread, _
                 nDPRec, dTickSize, _
                 dDateAtBarOutEx, fLowBound, fHighBound, Not OSUtility.modUtilityMain.goGlobals.Mode = enuMode.LAB_MODE, _
                 oDP.Date(nDPRec), mtSettings.dMultiplierDate, oDP.Close(nDPRec), fPrice)

                ' Ordinary days get at most 11 tries, attempts 0 through 10. On the seed day the
                ' loop condition is false, so that day gets a single try with the fixed grid
                ' bounds.
                nCurrentNewton = nCurrentNewton + 1

            Loop While Not bFound AndAlso TIIf(bForward, _
             nDaysBeforeExpiration <= nNumDays - 1, _
             nDaysBeforeExpiration >= 1) AndAlso nCurrentNewton <= 10
            'Don't stop with a single outbounds on the first day before expiration.  Remember that seeds will go past 0, and these usually go back further with smaller errors
            'back further.
            If bFound Then
                'In 1.1.18 I added *n so that I could backpropagate through 12:45 bars on a 5 minute chart.
                'Now we back propagate through every 5 minutes, so only remove that *n when we have an update

                afTBOs(nDaysBeforeExpiration) = oDP.TradePeriodPC.ConvertDateToTBO(oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1).MakeTradeDate(dDateAtBarOutEx.AddHours(23).AddMinutes(59)))
                'UPDATE 1.1.48, GetTBObySessionEndDatesandDate no longer returns the previous bars tbo+1, to fix CFSB-368,
                'We must now increment by 1 to keep history mode curves consistant
                'UPDATE 1.1.53, we CANNOT assume the last pt != last possible point, if you cross a day with a longer session than the
                'current day, this can happen.
                'UPDATE 1.1.53, Increment so 1.1.52 tests pass.  To remove, must respin all tests anyway and see what the results look like
                'then, to see if we can get away without it.
                If oDP.Periodicity = enuPeriodicity.enuPeriodMinutes OrElse Not OSUtility.modUtilityMain.goGlobals.Mode = enuMode.LAB_MODE Then afTBOs(nDaysBeforeExpiration) += 1

                ' Stores the solved price in the same slot as its TBO.
                afStarts(nDaysBeforeExpiration) = fPrice
            Else
                'UPDATED 1.1.18 UPDATED 1.1.28
                'Untouched for a day?  I am no longer allowing this to happen.
                'The change will not effect acutal outbounds back-propagation, just if we did not back propagate a value
                'with our newton's approximation.
                afTBOs(nDaysBeforeExpiration) = -1
                ' The day is unsolved. Because bSeedGood is cleared below, every later day of this
                ' curve is also marked -1.
                afStarts(nDaysBeforeExpiration) = -1
                'If we hit an outbounds in one day then we mark the entire curve
                'as bad because we know any propagation from this will lead to hitting outbounds.
                bSeedGood = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills a 1000-entry price grid and the position value at each grid price. The grid spans 0.1
    ''' to 5 times the underlying price, widened to any strike outside that range with 1% of the
    ''' underlying as margin. With bCurrentBar, values are taken at the record's date with no IV
    ''' adjustment and a default multiplier date; otherwise they are taken at the earliest option
    ''' expiration with fIVMultiplier and dMultiplierDate.
    ''' </summary>
    Private Shared Sub CalculateOutcome(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal bCurrentBar As Boolean, ByVal oDailyDP As EldeLin.CNSDPBase, ByVal fPriceUnderlier As Single, ByVal fCommissionPerContract As Single, _
     ByVal fBidAskSpread As Single, ByVal nNumDays As Integer, ByVal nDPRec As Integer, ByVal nCurrentRec As Integer, _
     ByVal fIVMultiplier As Single, ByVal dMultiplierDate As Date, _
     ByRef dMinExpDate As Date, ByRef afStockPrice() As Single, ByRef afOptionValues() As Single)

        Dim fMaxPriceVirtual As Single
        Dim fMinPriceVirtual As Single
        Dim fPriceDiffVirtual As Single
        Dim dExpirationDate As Date
        Dim nNumDaysBackPropagation As Integer
        Dim bIsRT As Boolean = Not OSUtility.modUtilityMain.goGlobals.Mode = enuMode.LAB_MODE

        ' For the current bar, nDPRec resolves to nCurrentRec; otherwise it moves nNumDays ahead,
        ' capped at nCurrentRec. With nDPRec 100, nCurrentRec 120 and 30 days, both cases give
        ' 120; with 10 days the second case gives 110.
        nNumDaysBackPropagation = TIIf(bCurrentBar, nNumDays - (nCurrentRec - nDPRec), 0)
        nDPRec = nDPRec + (nNumDays - nNumDaysBackPropagation)
        If nDPRec >= nCurrentRec Then nDPRec = nCurrentRec

        ' An underlying at 50 gives a grid from 5 to 250; a 300 strike raises the top to 300.5.
        fMaxPriceVirtual = fPriceUnderlier * 5
        fMinPriceVirtual = fPriceUnderlier * 0.1F
        dMinExpDate = #1/1/1970#
        For i As Integer = 0 To colPositions.Count - 1
            'Find the real min and max values based on All real strike prices within the times the
            'position model can be used (not after exp).
            If colPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                If colPositions(i).Contract.StrikePrice > fMaxPriceVirtual Then fMaxPriceVirtual = colPositions(i).Contract.StrikePrice + fPriceUnderlier * 0.01F
                ' Mirrors the top: with the underlying at 50, a 3 strike lowers the bottom to 2.5.
                If colPositions(i).Contract.StrikePrice < fMinPriceVirtual Then fMinPriceVirtual = colPositions(i).Contract.StrikePrice - fPriceUnderlier * 0.01F

                'Find the smallest expiration date.
                If dMinExpDate = #1/1/1970# OrElse colPositions(i).Contract.ExpirationDate < dMinExpDate Then _
                 dMinExpDate = colPositions(i).Contract.ExpirationDate
            End If
        Next
        ' 999 gaps make entry 0 the bottom of the grid and entry 999 the top.
        fPriceDiffVirtual = (fMaxPriceVirtual - fMinPriceVirtual) / 999.0F

        ' Without options, the expiration falls back to one month from now.
        If dMinExpDate = #1/1/1970# Then dMinExpDate = OSUtility.modUtilityMain.goGlobals.OT_Now.AddMonths(1)
        ' Valuation date: the record's date for the current bar, otherwise the earliest
        ' expiration.
        dExpirationDate = TIIf(bCurrentBar, oDailyDP.Date(nDPRec), dMinExpDate)

        ReDim afOptionValues(999)
        ReDim afStockPrice(999)
        For i As Integer = 0 To 999
            afStockPrice(i) = fMinPriceVirtual + i * fPriceDiffVirtual
            afOptionValues(i) = CTradeStats.PositionValueWithIV(colPositions, nDPRec, TIIf(bCurrentBar, 0.0F, fIVMultiplier), oDailyDP.Date(nDPRec), dExpirationDate, _
             TIIf(bCurrentBar, New Date(), dMultiplierDate), fPriceUnderlier, afStockPrice(i), fCommissionPerContract)
        Next

    End Sub

    ''' <summary>
    ''' Returns the starting prices for one target value. A positive fTargetSeed is used as the only
    ''' seed. Otherwise, each place where the value table crosses fSeedValue between neighbouring
    ''' grid prices gives a seed. When more than two are found, only the one closest to the first
    ''' position's entry stock price is kept, so the result has one or two seeds. Returns False when
    ''' there is none.
    ''' </summary>
    Private Function GetSeeds(ByVal fSeedValue As Single, ByVal afOptionValues() As Single, ByVal afStockPrice() As Single, ByVal fTargetSeed As Single, ByRef afSeeds() As Single) As Boolean
        Dim nCurCount As Integer
        Dim afSeed As New ArrayList(10)
        Dim fSeed As Single
        Dim bInTable As Boolean
        Dim nBestSeed As Integer
        Dim fError As Single

        If fTargetSeed > 0 Then
            ReDim afSeeds(0)
            afSeeds(0) = fTargetSeed
            Return True
        End If

        For i As Integer = 1 To afOptionValues.Length - 1
            If (afOptionValues(i) >= fSeedValue AndAlso afOptionValues(i - 1) <= fSeedValue) OrElse _
             (afOptionValues(i - 1) >= fSeedValue AndAlso afOptionValues(i) <= fSeedValue) Then
                ' A crossing counts only if the two values differ, so flat stretches equal to the
                ' target add nothing.
                If afOptionValues(i - 1) <> afOptionValues(i) Then
                    'If option values at this strike and the next are equal, take the previous strike
                    'stop the search here instead of barreling up and getting a possible infinite seed value.
                    If i < afOptionValues.Length - 1 AndAlso afOptionValues(i) = afOptionValues(i + 1) Then
                        ' When the value stays flat from i onward, the price before the crossing
                        ' is taken.
                        fSeed = afStockPrice(i - 1)
                    Else
                        ' Otherwise the grid price whose value is closer to the target is taken,
                        ' the lower one on a tie. Values of 90 and 110 around a target of 100 tie
                        ' and give the price at i-1.
                        fSeed = TIIf(Math.Abs(afOptionValues(i) - fSeedValue) < Math.Abs(afOptionValues(i - 1) - fSeedValue), afStockPrice(i), afStockPrice(i - 1))
                    End If

                    'make sure we did not already add this
                    bInTable = False
                    ' The candidate price is compared with the stored curve target values and
                    ' dropped on an exact match.
                    If mafCurveValues IsNot Nothing Then
                        For j As Integer = 0 To mafCurveValues.Length - 1
                            If mafCurveValues(j) = fSeed Then bInTable = True
                        Next
                    End If

                    If Not bInTable Then
                        'UPDATED 1.1.52, we do not limit seeds by the lowest seed.
                        'Better we continue showing curve backpropagates to the lowest possible value.
                        nCurCount += 1
                        afSeed.Add(fSeed)
                        ' Skips the next grid point so one crossing cannot yield two neighbouring
                        ' seeds.
                        i = i + 1
                    End If
                End If
            End If
        Next

        'if we did not find any seeds, then stop here.
        If nCurCount < 0 Then
            afSeeds = Nothing
            Return False
        End If

        If nCurCount < afSeed.Count Then afSeed.TrimToSize()
        afSeeds = afSeed.ToArray(GetType(Single))
        ' Three or more crossings collapse to the single seed nearest the first position's entry
        ' price. The first seed sets fError, and each closer seed lowers it.
        If afSeeds.Length > 2 Then
            For i As Integer = 0 To afSeeds.Length - 1
                If i = 0 OrElse (Math.Abs(afSeeds(i) - mtSettings.colPositions(0).StockPriceAtEntry) < fError) Then
                    fError = Math.Abs(afSeeds(i) - mtSettings.colPositions(0).StockPriceAtEntry)
                    nBestSeed = i
                End If
            Next
            fSeed = afSeeds(nBestSeed)
            ReDim afSeeds(0)
            afSeeds(0) = fSeed
        End If
        ' An empty list returns False.
        Return afSeeds.Length > 0

    End Function
    ''' <summary>
    ''' Joins the two curves of a two-seed set where both run out. It scans from the seed end;
    ''' forward arrays are reversed in place for the scan and reversed back afterwards, so the
    ''' stored arrays keep their layout. At the first day where either curve is -1, a day on which
    ''' both failed gets a shared point where the two lines would meet. A day on which only one
    ''' failed is filled from the other curve, if the other fails on the next day.
    ''' </summary>
    Private Sub CloseCurves(ByVal oDP As EldeLin.COTDPBase, ByVal nDPRec As Integer, ByVal nStartCurve As Integer, ByVal nNumSeeds As Integer, ByVal bForward As Boolean)
        Dim afUpperStarts() As Single
        Dim afLowerStarts() As Single
        Dim afUpperTBOs() As Single
        Dim afLowerTBOs() As Single
        Dim nConverge As Integer = -1
        Dim fConvergeOffset As Single

        ' Curves on other chart periodicities are left as computed.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily AndAlso oDP.Periodicity <> enuPeriodicity.enuPeriodMinutes Then Return
        If nNumSeeds <> 2 Then Return
        'collapse two seeds into a single line
        afUpperStarts = moCurves(nStartCurve)
        afLowerStarts = moCurves(nStartCurve + 1)

        afUpperTBOs = moTBOs(nStartCurve)
        afLowerTBOs = moTBOs(nStartCurve + 1)

        If bForward Then
            ' Both curves must end in -1 at the far end of the run; otherwise they are left as
            ' they are.
            If afUpperStarts(0) <> -1 OrElse afLowerStarts(0) <> -1 Then Exit Sub
            Array.Reverse(afUpperStarts)
            Array.Reverse(afLowerStarts)
            Array.Reverse(afUpperTBOs)
            Array.Reverse(afLowerTBOs)
        Else
            If afUpperStarts(afUpperStarts.Length - 1) <> -1 OrElse afLowerStarts(afLowerStarts.Length - 1) <> -1 Then Exit Sub
        End If

        ' The scan stops at the first day on which either curve has no price.
        For i As Integer = 0 To afUpperStarts.Length - 1
            'this would mean we do not have any seeds to work with this day, but then again, if we get one bad value
            'our curve should end there.
            If afUpperStarts(i) = -1 OrElse afLowerStarts(i) = -1 Then
                'set the day with the least bounds on at the intercept
                If afUpperStarts(i) = -1 AndAlso afLowerStarts(i) = -1 AndAlso i > 1 Then
                    ' Two solved days are needed before the converge day to measure each curve's
                    ' daily step.
                    nConverge = i
                    ' Difference of the two curves' last daily steps, which is how fast the gap
                    ' between them closes per day.
                    fConvergeOffset = afLowerStarts(nConverge - 1) - afLowerStarts(nConverge - 2) - afUpperStarts(nConverge - 1) + afUpperStarts(nConverge - 2)
                    'Now calculate the % offset from day by day
                    If fConvergeOffset <> 0 Then
                        Dim fPerc As Single
                        ' Fraction of a day until the gap closes. With upper prices 52 then 51 and
                        ' lower prices 48 then 49, the gap is 2 and the closing rate is 1-(-1)=2,
                        ' so the fraction is 1 and the upper curve continues to 51-1=50, where the
                        ' lines meet.
                        fPerc = (afUpperStarts(nConverge - 1) - afLowerStarts(nConverge - 1)) / fConvergeOffset
                        ' The meeting price uses the fraction before it is clamped below.
                        afUpperStarts(nConverge) = afUpperStarts(nConverge - 1) + ((afUpperStarts(nConverge - 1) - afUpperStarts(nConverge - 2)) * fPerc)
                        'I must limit % offset from 0 to 1, and -1.
                        If fPerc > 1 Then
                            fPerc = 1
                        ElseIf fPerc < -1 Then
                            fPerc = -1
                        End If
                        'Get the hypotnuse bar, do not create a deviation from vertical if the previous calculated bar was vertical or less. 
                        If afUpperTBOs(nConverge - 1) <= oDP.TBO(nDPRec) Then
                            fPerc = 0
                        End If
                        ' The meeting point's TBO moves by the clamped fraction of a bar, in the
                        ' direction the run was walking, and both curves then share this point.
                        afUpperTBOs(nConverge) = afUpperTBOs(nConverge - 1) - (fPerc * TIIf(bForward, -1, 1))
                        afLowerTBOs(nConverge) = afUpperTBOs(nConverge)
                        afLowerStarts(nConverge) = afUpperStarts(nConverge)
                    End If
                Else
                    'if we are still 1 bad value past the start of clean data, then 
                    If i < afUpperStarts.Length - 1 AndAlso afUpperStarts(i) = -1 AndAlso afLowerStarts(i + 1) = -1 Then
                        ' Upper failed here and lower fails on the next day, so upper takes
                        ' lower's point and both end together.
                        afUpperStarts(i) = afLowerStarts(i)
                        afUpperTBOs(i) = afLowerTBOs(i)

                    ElseIf i < afUpperStarts.Length - 1 AndAlso afUpperStarts(i + 1) = -1 AndAlso afLowerStarts(i) = -1 Then
                        ' The mirror case: lower failed here and upper fails on the next day, so
                        ' lower takes upper's point.
                        afLowerStarts(i) = afUpperStarts(i)
                        afLowerTBOs(i) = afUpperTBOs(i)
                    End If
                End If
                ' Only the first failing day is handled.
                Exit For
            End If
        Next

        ' Restores the forward layout that was reversed above.
        If bForward Then
            Array.Reverse(afUpperStarts)
            Array.Reverse(afLowerStarts)
            Array.Reverse(afUpperTBOs)
            Array.Reverse(afLowerTBOs)
        End If

    End Sub


    ''' <summary>
    ''' Rounds fPriceDiff in place to 2, 5 or 10 times a power of ten, at or above its scaled value,
    ''' and returns a Format pattern with just enough decimals for the new step. For example, 0.37
    ''' becomes 0.5 with "0.0", 23 becomes 50 with "0", and 5.45 becomes 10 with "0".
    ''' </summary>
    Private Shared Function DeterminePriceFormat(ByVal fMax As Single, ByRef fPriceDiff As Single) As String
        Dim sFormat As String
        Dim power As Integer

        ' A zero or negative step is left unchanged and gets format "0".
        If fPriceDiff <= 0 Then Return "0"

        '(0) make the smallest unit digit
        If fPriceDiff < 1 Or fPriceDiff > 10 Then
            ' Values from 1 to 10 keep power 0; all others are scaled into the 1..10 range by a
            ' power of ten.
            power = Fix(Math.Log10(fPriceDiff))
            ' Fix rounds toward zero, so fractions need one more negative power. For 0.37, log10
            ' is -0.43, Fix gives 0, and power becomes -1.
            If power <= 0 Then power = power - 1
            ' For the 0.37 case, 0.37 / 10^-1 gives 3.7.
            fPriceDiff = fPriceDiff / 10 ^ power
        End If

        '(1) make the decimal portion of the format string
        sFormat = TIIf(power < 0, "0." & New String("0"c, Math.Abs(power)), "0")

        '(2) lookup the new price diff
        If fPriceDiff < 2 Then
            fPriceDiff = 2 * 10 ^ power
        ElseIf fPriceDiff >= 2 And fPriceDiff < 5 Then
            fPriceDiff = 5 * 10 ^ power
        Else
            fPriceDiff = 10 * 10 ^ power
            ' A step of 10 times the power needs one decimal less; power -2 yields a 0.1 step
            ' shown with "0.0".
            sFormat = TIIf(power + 1 < 0, "0." & New String("0"c, Math.Abs(power + 1)), "0")
        End If

        '(4) insert the commas if there are more than 5 digits
        If Len(Format(Fix(fMax), "0")) > 5 Then sFormat = "#,###,###,###,##" & sFormat

        ' When fMax has more than five integer digits, such as 123456, the pattern returned here
        ' already carries the digit-group prefix added just above.
        Return sFormat

    End Function
End Class
