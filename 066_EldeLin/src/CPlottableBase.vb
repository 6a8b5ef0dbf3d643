' Holds everything a chart needs about one plottable result apart from its computed data:
' descriptive texts, per-line colors, styles and widths, numeric and string parameters with
' display and optimization ranges, heatmap and MarketVision settings, and the symbol and timeframe
' it is bound to. Subclasses fill it through the Initialize methods. Private set-flags record
' which ranges were given explicitly, so InitializeParameters generates defaults only for the
' rest. Compare defines an ordering and equality over these settings, while AdjustDP and Dispose
' manage a data reference held from goIDataServer. Members generally run inside a Try whose
' FilterNativeException filter decides what is caught and passed to LogError.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices

'---------------------------------------------------------------------------------------
' Module    : CPlottable
' Project   : OpenTick
' Purpose   : Representation of one plottable result of a system.
'
' Class which represents something which can get plotted (e.g. an indicator, meter, system, ...).
' It has to be implemented once for every different kind of plot-result (e.g. indicator, systemsignal, ...)
'
' What can get plotted (a representation for each is needed):
'   - Name of INSPlottable (e.g. "SMA")
'   - Descriptions of plot (short and long versions)
'   - Settings for each line (color, style)
'   - Settings for each parameter (usedunit, min, max)
'   - Plot
'---------------------------------------------------------------------------------------

Public MustInherit Class CPlottableBase
    Implements INSPlottable, IComparer, IDisposable
    Implements System.IComparable

    '-> LIBRARY-PROPERTIES --------------------------------------------------------------------
    Private moLibrary As CLibraryBase                   ' Parent. That library which 'owns' the indicator. Is empty for non-plottables, like CSystemSignals (but may exist for the latter).
    Protected mnLibraryId As Integer                    ' OTClient-ID of the library code. Used to identify the origin Library. Available even if the Library-Object is not set.
    Protected mbProprietary As Boolean                  ' Indicates that this is a proprietary function. This concept differentiates the functionality in public frameworks and is a placeholder for an extension.
    ''' <summary>
    ''' Set to True only by MakeHeatmap. When True, Compare skips the swept parameter's value and
    ''' compares the sweep range instead, and SupportsTimeframe turns False.
    ''' </summary>
    Protected mbHeatMap As Boolean                      ' Indicates that this plot will be rendered as heatmap. Needs default settings and special min/max/inc value treatment
    ''' <summary>
    ''' Set by MakeMarketVision. Compare looks at the MarketVision bin settings only when this is
    ''' True and mbHeatMap is False.
    ''' </summary>
    Protected mbMarketVision As Boolean                 ' Indicates that this plot will be rendered as markevision. Needs default settings and special min/max/inc value treatment
    ''' <summary>
    ''' Set by MakeCloud and read through Cloud. Compare does not include it as a key.
    ''' </summary>
    Protected mbCloud As Boolean                        ' Indicates that this plot will be rendered as cloud
    Protected mbHidden As Boolean                       ' Indicates that this indicator is KNOWN but should not be displayed to the users in menus
    '<- LIBRARY-PROPERTIES --------------------------------------------------------------------

    '-> DESCRIPTION ---------------------------------------------------------------------------
    Protected msName As String                          ' Name of Plottable (e.g. VOL)
    Protected msShortName As String                     ' Name which gets displayed in the legend (e.g. VOL (40,70))
    Protected msAbbreviation As String                  ' Abbreviation of the plottable
    Protected msSummary As String                       ' Overall summary/short description of the plottable
    Protected msDescription As String                   ' Description of plottable
    Protected msMenuCategory As String                  ' Category of indicator in controls like MS MenuToolbar
    Protected mbEnabled As Boolean                      ' Indicates that this function is available for the current system.
    Private mbDescriptionSet As Boolean                 ' Indicates that this has been set correctly
    Protected mbSignalsBased As Boolean                 ' Indicates if this function can be used in dbsignals
    Protected mbDisplayCaption As Boolean               ' Indicates that we should display the caption
    Protected moParent As CSystemPlotBase               ' Parent-Module. Can be null for library-indicators
    '<- DESCRIPTION ---------------------------------------------------------------------------

    '-> PROPERTIES ----------------------------------------------------------------------------
    Protected mfCrosshairValue As Single                ' Value which should be used to snap the crosshair to when mouse hovers over this plottable
    '<- PROPERTIES ----------------------------------------------------------------------------

    '-> Line-Settings -------------------------------------------------------------------------
    Protected mnNumLines As Integer                             ' Number of lines
    ''' <summary>
    ''' May stay Nothing, in which case LineName generates names. InitializeDisplaySettings stores
    ''' the caller's array itself, not a copy.
    ''' </summary>
    Protected masLineName As String()                           ' Names of lines (e.g. Chart, Signal, TimeLine)
    ''' <summary>
    ''' There are three parallel groups of per-line arrays, each nNumLines long after
    ''' InitializeDisplaySettings: the defaults, the active values read by LineColor, LineStyle,
    ''' LineWidth and Compare, and the Changed copies. Colors in all three groups are Win32 integers
    ''' produced by ColorTranslator.ToWin32, not ARGB values.
    ''' </summary>
    Protected manLineColorDefault As Integer()                  ' Default-Color of line
    Protected manLineStyleDefault As enuLineStyle()             ' Default-Style of line
    Protected manLineWidthDefault As Short()                    ' Default-Width of line

    ''' <summary>
    ''' The active settings start as copies of the defaults. They change through LineColor,
    ''' LineStyle and LineWidth, or when a caller writes into the arrays returned by ArrLineColor,
    ''' ArrLineStyle and ArrLineWidth.
    ''' </summary>
    Protected manLineColor As Integer()                         ' Color of line
    Protected manLineStyle As enuLineStyle()                    ' Style of line
    Protected manLineWidth As Short()                           ' Width of line

    ''' <summary>
    ''' These are kept apart from the active arrays. Writes through LineColorChanged and its
    ''' siblings leave manLineColor, manLineStyle, manLineWidth and therefore Compare unaffected.
    ''' </summary>
    Protected manLineColorChanged As Integer()                  ' Color changed
    Protected manLineWidthChanged As Short()                    ' Width changed
    Protected manLineStyleChanged As enuLineStyle()             ' Style changed

    '<- Line-Settings -------------------------------------------------------------------------

    '-> Display-Settings ----------------------------------------------------------------------
    Protected moDescriptiveImage As Image                       ' Image which should be used to display in context menu. To have a visual understand on what a plot does
    Private mbDisplaySettingsSet As Boolean                     ' Indicates that display settings have been set correctly
    '<- Display-Settings ----------------------------------------------------------------------

    '-> Parameter-Display-Settings ------------------------------------------------------------
    Protected mafMinDisplayValue As Single()                    ' Minimum allowed display value
    Protected mafMaxDisplayValue As Single()                    ' Maximum allowed display value
    ''' <summary>
    ''' Holds the number of enumeration choices per parameter. Entry i bounds the search over
    ''' manEnumValues(i) and masEnumNames(i) in ParameterValueEnum. Nothing means no enumerations,
    ''' and ParameterDisplayEnum then reports zero choices.
    ''' </summary>
    Protected manEnumCount As Integer()
    ''' <summary>
    ''' Jagged array: manEnumValues(i)(k) is the numeric value of choice k of parameter i, which is
    ''' matched against mafParamValue(i).
    ''' </summary>
    Protected manEnumValues As Integer()()
    ''' <summary>
    ''' Holds the display names of the choices, with the same shape and order as manEnumValues.
    ''' </summary>
    Protected masEnumNames As String()()
    ''' <summary>
    ''' While this is False, InitializeParameters overwrites every display range with generated
    ''' defaults. Once True, only newly added trailing parameters receive defaults.
    ''' </summary>
    Private mbParamDisplaySet As Boolean                        ' Indicates that parameter display settings have been set correctly
    '<- Parameter-Display-Settings ------------------------------------------------------------

    '-> Parameter -----------------------------------------------------------------------------
    Protected mnNumParameters As Integer                        ' Number of parameters
    Protected masParamName As String()                          ' Name of each parameter value
    ''' <summary>
    ''' While mbParamSet is False, the ParameterType property ignores this array and reports Float
    ''' for every index.
    ''' </summary>
    Protected manParamType As enuParamType()                    ' Types of Parameter Values
    Protected mabParamUsesUnit As Boolean()                     ' Store if Parameter uses unit or not (array-position identical to mafParamValue, ...)
    ''' <summary>
    ''' Holds the current values and starts equal to the fixed values. String parameters keep 0
    ''' here; their text lives in masParamValueString.
    ''' </summary>
    Protected mafParamValue As Single()                         ' Value of each parameter
    ''' <summary>
    ''' Set only at the end of the full InitializeParameters. ParameterType and WarmupPeriod depend
    ''' on it.
    ''' </summary>
    Private mbParamSet As Boolean                               ' Indicates that parameters have been set correctly

    Protected mnNumParametersString As Integer                      ' Count of string parameters
    ''' <summary>
    ''' Maps each slot of the string arrays to its overall parameter index, searched linearly. For
    ''' example, {1, 3} puts parameter 3's text in slot 1.
    ''' </summary>
    Protected manParamIndexString As Integer()                      ' 0-based-index of each param-value
    ''' <summary>
    ''' This is a Clone of the fixed texts made in InitializeParametersString, so writing here
    ''' leaves masParamFixValueString unchanged.
    ''' </summary>
    Protected masParamValueString As String()                       ' Alphanumerical value of each parameter
    Protected masParamFixValueString As String()                    ' Alphanumerical fix value of each parameter 

    Private mbParamStringSet As Boolean                         ' Indicates that string parameters have been set correctly
    '<- Parameter -----------------------------------------------------------------------------

    '-> PARAMETER-OPTIMIZATION-SETTINGS -------------------------------------------------------
    '(While optimizing the values are changing all the time -> we need to store
    '   min-, max- and increment-values in separate arrays)
    Protected mafParamMinValue As Single()                      ' Minimum Values while optimizing
    Protected mafParamMaxValue As Single()                      ' Maximum Values while optimizing
    Protected mafParamIncValue As Single()                      ' Increment while optimizing
    ''' <summary>
    ''' Source for both the initial mafParamValue entries and InitializeMinMaxIncArray's banded
    ''' default ranges.
    ''' </summary>
    Protected mafParamFixValue As Single()                      ' Used for constant values 
    ''' <summary>
    ''' InitializeOptimization reallocates this array as all zeros on every call.
    ''' </summary>
    Protected mafParamOptimize As Single()                      ' Current optimization value (Min -> Max)
    Protected mabParamOptimized As Boolean()                    ' Used for Optimizing. Indicates that this Parameter should be optimized
    ''' <summary>
    ''' While this is False, InitializeParameters and the array form of
    ''' InitializeParameterDisplaySettings rebuild every optimization range. InitializeOptimization
    ''' sets it to True.
    ''' </summary>
    Private mbParamOptimizationSet As Boolean                   ' Indicates that system parameters for optimization have been sucessfully retrieved (not if there are any or not)
    '<- PARAMETER-OPTIMIZATION-SETTINGS --------------------------------------------------------

    '-> HEATMAP-PROPERTIES ---------------------------------------------------------------------
    Protected mnHeatmapParameterIndex As Integer                                ' Indexes the heatmap parameter (defines with which parameter the heatmap operates)
    ''' <summary>
    ''' These three fields give the heatmap parameter's sweep range. ShortNameParam and
    ''' ParametersDescription print the minimum and maximum in place of that parameter's value.
    ''' Compare compares all three when Heatmap is True. MakeHeatmap sets them to 6, 50 and 2.
    ''' </summary>
    Protected mfHeatmapParameterMinimum As Single
    Protected mfHeatmapParameterMaximum As Single
    Protected mfHeatmapParameterIncrement As Single
    ''' <summary>
    ''' The gradient colors are shared by heatmap and MarketVision modes, because MakeMarketVision
    ''' writes these same fields. Compare compares them as ARGB integers in either mode.
    ''' </summary>
    Protected moHeatmapLowColor As Color
    Protected moHeatmapMiddleColor As Color
    Protected moHeatmapHighColor As Color
    '<- HEATMAP-PROPERTIES ---------------------------------------------------------------------

    '-> MARKETVISION-PROPERTIES ----------------------------------------------------------------
    Protected mnMTVisionBinMethod As enuMTVisionBinMethod
    ''' <summary>
    ''' Compare uses these MarketVision bin settings only when MarketVision is True and Heatmap is
    ''' False. The custom bin text is compared ordinally.
    ''' </summary>
    Protected mfMTVBinMin As Single
    Protected mfMTVBinMax As Single
    Protected mnMTVBinNumbers As Integer
    Protected msMTVBinCustom As String
    '<- MARKETVISION-PROPERTIES ----------------------------------------------------------------

    '-> SYMBOL---------------------------------------------------------------------------
    Protected mnPlotType As enuPlotType                 ' Type of this plottable (unique for each inheritance of CNSPlottableItem).
    ''' <summary>
    ''' Starting with an empty string rather than Nothing keeps AdjustDP's Length test valid for a
    ''' plottable whose symbol was never set.
    ''' </summary>
    Protected msSymbol As String = ""                   ' Symbol
    Protected msCountry As String                       ' Country
    Protected msExchange As String                      ' Exchange
    Protected mnSymbolType As enuSymbolType             ' Symboltype (see modMain)
    Protected mnTimeframe As Integer                    ' Timeframe
    Protected msFixedTimeframe As String                ' Fixed timeframe
    ''' <summary>
    ''' Compare compares this numerically, right after Timeframe.
    ''' </summary>
    Protected mnTimeframeMethod As enuHigherTimeframesMethod
    ''' <summary>
    ''' SetSymbol and Dispose clear this flag, so the next AdjustDP looks the symbol up again.
    ''' </summary>
    Protected mbSymbolResolved As Boolean               ' Flag indicating whether the symbol values have been resolved.
    ''' <summary>
    ''' The reference comes from and is returned to goIDataServer. AdjustDP frees any previous
    ''' reference before requesting a new one, and Dispose frees it too.
    ''' </summary>
    Protected moDataReference As IOTRTData              ' Reference for the data-object (used for adjusting the Dataprovider to differentiate against old dataproviders)
    '<- SYMBOL---------------------------------------------------------------------------
    ' constants to keep information about which properties have been set by a systems (e.g. EasyLanguage)
    <Guid("782D0A5E-2883-4E38-B669-F9F6AB9894A4")>
    Public Enum GivenProperty
        None = 0
        Color = 1
        ColorWidth = 2
        All = 3
    End Enum
    ''' <summary>
    ''' Holds one entry per line. InitializeDisplaySettings sizes it and resets every entry to None;
    ''' LineProperty reads and writes it. ResetLines leaves it untouched.
    ''' </summary>
    Protected manPlotProperty() As GivenProperty
    '-> POSTDIALOG-PROPERTIES FOR STRATEGYDEFINITIONS ------------------------------------------
    Structure TypeFulcrumPlotInfo
        Dim sName As String
        Dim nColor As Integer
        Dim nWidth As Short
        Dim nStyle As enuLineStyle
    End Structure


    '<- POSTDIALOG-PROPERTIES FOR STRATEGYDEFINITIONS ------------------------------------------

    '-> GRAPHCONTROL-PROPERTIES ----------------------------------------------------------------
    Private moStrategyBlock As CStrategyBlockBase
    Private msStrategyName As String
    Private mbRightClickGraph As Boolean
    '<- GRAPHCONTROL-PROPERTIES ----------------------------------------------------------------
    Public Overridable Sub ResetLines()
        ' Empties every per-line array and sets the count to 0, so a following
        ' InitializeDisplaySettings starts from scratch. The arrays become empty rather than
        ' Nothing. Because masLineName is then empty and not Nothing, LineName takes its indexed
        ' branch instead of generating names. manPlotProperty keeps its previous contents.
        Dim sNativeInfo As String = String.Empty
        Try
            mnNumLines = 0
            ReDim masLineName(-1)
            ReDim manLineColorDefault(-1), manLineStyleDefault(-1), manLineWidthDefault(-1)
            ReDim manLineColor(-1), manLineStyle(-1), manLineWidth(-1)
            ReDim manLineColorChanged(-1), manLineWidthChanged(-1), manLineStyleChanged(-1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' After logging, execution continues past End Try. A function in this pattern
            ' therefore returns whatever its result variable already held, which is the type's
            ' default if nothing was assigned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub ResetParameters()
        ' Clears all parameter data and the four set flags, so the next InitializeParameters
        ' computes display and optimization ranges afresh. Arrays become empty rather than
        ' Nothing, which the Length checks in InitializeParameters and in the per-parameter
        ' InitializeParameterDisplaySettings rely on. masEnumNames and manEnumCount are set to
        ' Nothing.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Empty the arrays by reinitializing them to an empty size
            ReDim mafMinDisplayValue(-1), mafMaxDisplayValue(-1), manEnumValues(-1)
            manEnumCount = Nothing
            masEnumNames = Nothing
            mbParamDisplaySet = False
            mnNumParameters = 0
            ReDim masParamName(-1), manParamType(-1), mabParamUsesUnit(-1), mafParamValue(-1)
            mbParamSet = False
            mnNumParametersString = 0
            ReDim manParamIndexString(-1), masParamValueString(-1), masParamFixValueString(-1)
            mbParamStringSet = False
            ReDim mafParamMinValue(-1), mafParamMaxValue(-1), mafParamIncValue(-1), mafParamFixValue(-1), mafParamOptimize(-1), mabParamOptimized(-1)
            mbParamOptimizationSet = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the data reference obtained by AdjustDP back to goIDataServer and clears
    ''' mbSymbolResolved, so a later AdjustDP resolves the symbol again. A second call does nothing,
    ''' because the reference is then Nothing. Line, parameter and library state are left as they
    ''' are.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            If (Not moDataReference Is Nothing) Then
                goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
                moDataReference = Nothing
                mbSymbolResolved = False
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    '-> INTERFACE "IComparer" -------------------------------------
    Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Orders two plottables by a fixed chain of keys and returns at the first difference. The
        ' keys are plot type, name, parameter count, line count, each parameter's type and value,
        ' heatmap flag, MarketVision flag, symbol, timeframe and timeframe method. Last come
        ' either the mode settings with gradient colors or, in plain mode, each line's style. Zero
        ' means every key matched. Example: PlotType 2 against 5 returns 2 - 5 = -3.
        Dim nRet As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Or evaluates both TypeOf tests. If either fails, the exception thrown here goes
            ' through the same filtered Catch as any other error.
            If Not TypeOf x Is CPlottableBase Or Not TypeOf y Is CPlottableBase Then
                Throw New ArgumentException("Invalid object type (!=CPlottableBase).", x.ToString & "; " & y.ToString)
            End If

            ' Option Strict Off permits this implicit narrowing from Object.
            Dim oP1 As CPlottableBase = x
            Dim oP2 As CPlottableBase = y

            ' Compare type
            If oP1.PlotType <> oP2.PlotType Then
                ' Differences of enum values or counts carry the result's sign. Callers of
                ' IComparer rely only on that sign.
                nRet = oP1.PlotType - oP2.PlotType
                GoTo ExitHere
            End If

            ' Compare name
            If String.Compare(oP1.Name, oP2.Name) <> 0 Then
                ' String.Compare is culture-sensitive and case-sensitive here, and a Nothing name
                ' sorts before any text.
                nRet = String.Compare(oP1.Name, oP2.Name)
                GoTo ExitHere
            End If

            ' Compare number of parameters
            If oP1.NumParameters <> oP2.NumParameters Then
                nRet = oP1.NumParameters - oP2.NumParameters
                GoTo ExitHere
            End If

            ' Compare number of lines
            If oP1.NumLines <> oP2.NumLines Then
                nRet = oP1.NumLines - oP2.NumLines
                GoTo ExitHere
            End If

            ' Compare parameter value
            Dim nParam As Integer
            ' NumParameters and NumLines must already match at this point, so every index valid
            ' for oP1 is also valid for oP2 in both loops.
            For nParam = 0 To oP1.NumParameters - 1

                ' Types are compared per index first, so values are only ever compared between
                ' parameters of the same kind.
                If oP1.ParameterType(nParam) <> oP2.ParameterType(nParam) Then
                    nRet = oP1.ParameterType(nParam) - oP2.ParameterType(nParam)
                    GoTo ExitHere
                End If
                Select Case oP1.ParameterType(nParam)
                    Case enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypePeriod
                        ' When oP1 is a heatmap, its swept parameter is skipped here, because the
                        ' sweep range below describes it. A difference in the heatmap flags is
                        ' still caught further down.
                        If Not (oP1.Heatmap) OrElse (nParam <> oP1.HeatmapParameterIndex) Then
                            If oP1.ParameterValue(nParam) > oP2.ParameterValue(nParam) Then
                                nRet = 1
                                GoTo ExitHere
                            ElseIf oP1.ParameterValue(nParam) < oP2.ParameterValue(nParam) Then
                                nRet = -1
                                GoTo ExitHere
                            End If
                        End If
                    ' Enum, Boolean and Plot parameters keep their choice as a number in
                    ' mafParamValue, so they compare numerically like the other values.
                    Case enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypePlot
                        If oP1.ParameterValue(nParam) > oP2.ParameterValue(nParam) Then
                            nRet = 1
                            GoTo ExitHere
                        ElseIf oP1.ParameterValue(nParam) < oP2.ParameterValue(nParam) Then
                            nRet = -1
                            GoTo ExitHere
                        End If
                    Case enuParamType.enuParamTypeString
                        ' String parameters compare their current text through the index map.
                        ' Their mafParamValue entries play no part.
                        If String.Compare(oP1.ParameterValueString(nParam), oP2.ParameterValueString(nParam)) <> 0 Then
                            nRet = String.Compare(oP1.ParameterValueString(nParam), oP2.ParameterValueString(nParam))
                            GoTo ExitHere
                        End If
                End Select
            Next nParam

            ' Compare Heatmap switched on or off
            If oP1.Heatmap <> oP2.Heatmap Then
                ' Boolean.CompareTo puts False before True, so a plain plottable sorts before an
                ' otherwise identical heatmap one.
                nRet = oP1.Heatmap.CompareTo(oP2.Heatmap)
                GoTo ExitHere
            End If

            ' Compare MarketVision switched on or off
            If oP1.MarketVision <> oP2.MarketVision Then
                nRet = oP1.MarketVision.CompareTo(oP2.MarketVision)
                GoTo ExitHere
            End If

            ' Compare symbol
            If String.Compare(oP1.Symbol, oP2.Symbol) <> 0 Then
                ' This comparison is case-sensitive, while AdjustDP matches symbols ignoring case.
                nRet = String.Compare(oP1.Symbol, oP2.Symbol)
                GoTo ExitHere
            End If

            ' Compare timeframe
            If oP1.Timeframe <> oP2.Timeframe Then
                ' Integer.CompareTo returns -1, 0 or 1 rather than the difference.
                nRet = oP1.Timeframe.CompareTo(oP2.Timeframe)
                GoTo ExitHere
            End If

            ' Compare fixed timeframe method
            If oP1.TimeframeMethod <> oP2.TimeframeMethod Then
                nRet = oP1.TimeframeMethod - oP2.TimeframeMethod
                GoTo ExitHere
            End If

            ' Compare Heatmap/MarketVision-Properties (when set to TRUE)
            If (oP1.Heatmap OrElse oP1.MarketVision) Then

                ' Compare Heatmap-Properties
                If oP1.Heatmap Then
                    ' The Heatmap and MarketVision flags already match for both objects here, so
                    ' testing oP1 alone decides the branch for both. When both flags are set, only
                    ' the heatmap settings are compared.
                    If oP1.HeatmapParameterIndex > oP2.HeatmapParameterIndex Then
                        nRet = 1
                        GoTo ExitHere
                    ElseIf oP1.HeatmapParameterIndex < oP2.HeatmapParameterIndex Then
                        nRet = -1
                        GoTo ExitHere
                    End If
                    If oP1.HeatmapParameterMinimum > oP2.HeatmapParameterMinimum Then
                        nRet = 1
                        GoTo ExitHere
                    ElseIf oP1.HeatmapParameterMinimum < oP2.HeatmapParameterMinimum Then
                        nRet = -1
                        GoTo ExitHere
                    End If
                    If oP1.HeatmapParameterMaximum > oP2.HeatmapParameterMaximum Then
                        nRet = 1
                        GoTo ExitHere
                    ElseIf oP1.HeatmapParameterMaximum < oP2.HeatmapParameterMaximum Then
                        nRet = -1
                        GoTo ExitHere
                    End If
                    If oP1.HeatmapParameterIncrement > oP2.HeatmapParameterIncrement Then
                        nRet = 1
                        GoTo ExitHere
                    ElseIf oP1.HeatmapParameterIncrement < oP2.HeatmapParameterIncrement Then
                        nRet = -1
                        GoTo ExitHere
                    End If
                Else

                    ' Compare MarketVision-Properties
                    If oP1.MarketVision = True Then
                        ' Bin method first, then minimum, maximum, bin count and custom text, each
                        ' deciding only when all earlier ones match.
                        If oP1.MTVBinMethod <> oP2.MTVBinMethod Then
                            nRet = oP1.MTVBinMethod - oP2.MTVBinMethod
                            GoTo ExitHere
                        End If
                        If oP1.MTVBinMinimum <> oP2.MTVBinMinimum Then
                            nRet = oP1.MTVBinMinimum.CompareTo(oP2.MTVBinMinimum)
                            GoTo ExitHere
                        End If
                        If oP1.MTVBinMaximum <> oP2.MTVBinMaximum Then
                            nRet = oP1.MTVBinMaximum.CompareTo(oP2.MTVBinMaximum)
                            GoTo ExitHere
                        End If
                        If oP1.MTVBinNumbers <> oP2.MTVBinNumbers Then
                            nRet = oP1.MTVBinNumbers.CompareTo(oP2.MTVBinNumbers)
                            GoTo ExitHere
                        End If
                        ' Ordinal comparison looks at the exact characters, so "20, 50, 80" and
                        ' "20,50,80" are different keys.
                        If oP1.msMTVBinCustom <> oP2.msMTVBinCustom Then
                            nRet = String.CompareOrdinal(oP1.msMTVBinCustom, oP2.msMTVBinCustom)
                            GoTo ExitHere
                        End If
                    End If
                End If

                ' The gradient colors are compared in both modes, because MakeHeatmap and
                ' MakeMarketVision both fill these fields. ToArgb turns each color into one
                ' integer for ordering.
                If oP1.HeatmapLowColor.ToArgb <> oP2.HeatmapLowColor.ToArgb Then
                    If oP1.HeatmapLowColor.ToArgb > oP2.HeatmapLowColor.ToArgb Then
                        nRet = 1
                        GoTo ExitHere
                    End If
                    nRet = -1
                    GoTo ExitHere
                End If
                If oP1.HeatmapMiddleColor.ToArgb <> oP2.HeatmapMiddleColor.ToArgb Then
                    If oP1.HeatmapMiddleColor.ToArgb > oP2.HeatmapMiddleColor.ToArgb Then
                        nRet = 1
                        GoTo ExitHere
                    End If
                    nRet = -1
                    GoTo ExitHere
                End If
                If oP1.HeatmapHighColor.ToArgb <> oP2.HeatmapHighColor.ToArgb Then
                    If oP1.HeatmapHighColor.ToArgb > oP2.HeatmapHighColor.ToArgb Then
                        nRet = 1
                        GoTo ExitHere
                    End If
                    nRet = -1
                    GoTo ExitHere
                End If

            Else

                ' Compare properties of each line
                Dim nLine As Integer
                ' In plain mode, lines are compared one by one on color, style and width.
                ' LineColor rebuilds a Color from the stored Win32 integer, and ToArgb gives the
                ' value that is ordered.
                For nLine = 0 To oP1.NumLines - 1

                    If oP1.LineColor(nLine).ToArgb <> oP2.LineColor(nLine).ToArgb Then
                        If oP1.LineColor(nLine).ToArgb > oP2.LineColor(nLine).ToArgb Then
                            nRet = 1
                            GoTo ExitHere
                        Else
                            nRet = -1
                            GoTo ExitHere
                        End If
                    End If

                    If oP1.LineStyle(nLine) <> oP2.LineStyle(nLine) Then
                        nRet = oP1.LineStyle(nLine) - oP2.LineStyle(nLine)
                        GoTo ExitHere
                    End If

                    If oP1.LineWidth(nLine) <> oP2.LineWidth(nLine) Then
                        nRet = oP1.LineWidth(nLine) - oP2.LineWidth(nLine)
                        GoTo ExitHere
                    End If
                Next

            End If

            ' Reached only when every key matched. Each GoTo above skips this assignment and lands
            ' at ExitHere with nRet already set.
            nRet = 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

' Also reached after a filtered exception is logged. nRet then holds whatever was assigned before
' the failure, or 0 if nothing was.
ExitHere:

        Compare = nRet
    End Function

    '-> BASICS --------------------------------------------------------------------------------
    Public Overridable Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Compares Me with obj through the same Compare chain, so sorting a collection of
        ' plottables with the default comparer gives Compare's order.
        Dim nRet As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            nRet = Compare(Me, obj)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        CompareTo = nRet
    End Function


    '<- BASICS --------------------------------------------------------------------------------

    '-> INITIALIZATION ------------------------------------------------------------------------
    Public Overridable Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        ' Stores the library id and the three texts, and resets msSummary to an empty string.
        ' msAbbreviation and msMenuCategory are left untouched, which lets the overload with
        ' sAbbreviation set the abbreviation after this call.
        Dim sNativeInfo As String = String.Empty
        Try
            mnLibraryId = nLibraryId
            msName = sName
            msShortName = sShortName
            msDescription = sDescription
            msSummary = ""

            mbDescriptionSet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Library id 0 is used here. LibraryID still returns the attached library's id
            ' whenever moLibrary is set.
            InitializeDescription(0, sName, sShortName, sDescription)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sAbbreviation As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Order matters: the base call resets msSummary but not msAbbreviation, so the
            ' abbreviation has to be written after it.
            InitializeDescription(0, sName, sShortName, sDescription)
            msAbbreviation = sAbbreviation
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' MenuCategory returns this only while no library is attached.
            msMenuCategory = sMenuCategory
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes every per-line array to nNumLines and fills defaults, active values and Changed copies
    ''' with the same starting values. Any optional array may be Nothing. Styles then default to
    ''' enuLineStyleFirst and widths to 1, and colors cycle red, green, blue, purple by line index.
    ''' Any array that is passed must hold at least nNumLines entries.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal asLineName As String(), _
                                                     ByVal anLineColorDefault() As Color, _
                                                     ByVal anLineStyleDefault() As enuLineStyle, _
                                                     ByVal anLineWidthDefault() As Short, _
                                                     ByVal oDescriptiveImage As Image)
        Dim sNativeInfo As String = String.Empty
        Try
            'Line settings
            Dim nLine As Integer
            mnNumLines = nNumLines

            ' The caller's name array is kept by reference, and its length is not checked against
            ' nNumLines. Passing Nothing makes LineName generate names.
            masLineName = asLineName
            ' With nNumLines = 0, each ReDim creates an empty array and the loop below does not
            ' run.
            ReDim manLineColorDefault(nNumLines - 1)
            ReDim manLineStyleDefault(nNumLines - 1)
            ReDim manLineWidthDefault(nNumLines - 1)

            ReDim manLineColor(nNumLines - 1)
            ReDim manLineStyle(nNumLines - 1)
            ReDim manLineWidth(nNumLines - 1)

            ReDim manPlotProperty(nNumLines - 1)
            ReDim manLineColorChanged(nNumLines - 1), manLineWidthChanged(nNumLines - 1), manLineStyleChanged(nNumLines - 1)
            For nLine = 0 To mnNumLines - 1
                If anLineStyleDefault IsNot Nothing Then
                    manLineStyleDefault(nLine) = anLineStyleDefault(nLine)
                Else
                    manLineStyleDefault(nLine) = enuLineStyle.enuLineStyleFirst
                End If
                If anLineWidthDefault IsNot Nothing Then
                    manLineWidthDefault(nLine) = anLineWidthDefault(nLine)
                Else
                    manLineWidthDefault(nLine) = 1
                End If
                If anLineColorDefault IsNot Nothing Then
                    ' Colors are stored as Win32 integers. ToWin32 keeps red, green and blue and
                    ' drops alpha.
                    manLineColorDefault(nLine) = Drawing.ColorTranslator.ToWin32(anLineColorDefault(nLine))
                Else
                    Select Case (nLine Mod 4)
                        Case 0
                            manLineColorDefault(nLine) = Drawing.ColorTranslator.ToWin32(Color.Red)
                        Case 1
                            manLineColorDefault(nLine) = Drawing.ColorTranslator.ToWin32(Color.Green)
                        Case 2
                            manLineColorDefault(nLine) = Drawing.ColorTranslator.ToWin32(Color.Blue)
                        Case 3
                            manLineColorDefault(nLine) = Drawing.ColorTranslator.ToWin32(Color.Purple)
                    End Select
                End If
                ' Active and Changed values start as exact copies of the defaults. Two plottables
                ' built with the same defaults therefore compare equal on their lines.
                manLineColor(nLine) = manLineColorDefault(nLine)
                manLineStyle(nLine) = manLineStyleDefault(nLine)
                manLineWidth(nLine) = manLineWidthDefault(nLine)

                ' Every line starts at GivenProperty.None, and stays there until a caller sets
                ' LineProperty.
                manPlotProperty(nLine) = GivenProperty.None

                manLineColorChanged(nLine) = manLineColorDefault(nLine)
                manLineStyleChanged(nLine) = manLineStyleDefault(nLine)
                manLineWidthChanged(nLine) = manLineWidthDefault(nLine)

            Next nLine

            'Display settings
            moDescriptiveImage = oDescriptiveImage
            mbDisplaySettingsSet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' This shorter overload, like the others below, forwards to the six-argument form. It passes
    ''' Nothing for every omitted argument, so that form's defaults apply.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal asLineName As String(), _
                                                     ByVal anLineColorDefault() As Color, _
                                                     ByVal anLineStyleDefault() As enuLineStyle, _
                                                     ByVal anLineWidthDefault() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal asLineName As String(), _
                                                     ByVal anLineColorDefault() As Color, _
                                                     ByVal anLineStyleDefault() As enuLineStyle)
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal asLineName As String(), _
                                                     ByVal anLineColorDefault() As Color)
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal asLineName As String())
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, asLineName, Nothing, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, Nothing, Nothing, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Colors only: names stay Nothing, so LineName produces "First Line", "Second Line" and so on.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, _
                                                     ByVal anLineColorDefault() As Color)
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeDisplaySettings(nNumLines, Nothing, anLineColorDefault, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ' Allows to change only the parameter display settings
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue As Single(), _
                                                              ByVal afMaxDisplayValue As Single(), _
                                                              ByVal abParamUsesUnit As Boolean(), _
                                                              ByVal anEnumCount As Integer(), _
                                                              ByVal anEnumValues As Integer()(), _
                                                              ByVal asEnumNames As String()())
        ' Replaces the display ranges, unit flags and enumeration tables by reference. While no
        ' optimization settings exist, it also derives them: optimization min and max become
        ' copies of the display values, increments become 1, and nothing is marked as optimized.
        ' afMinDisplayValue and afMaxDisplayValue must not be Nothing, because their Length is
        ' read.
        Dim sNativeInfo As String = String.Empty
        Try
            mafMinDisplayValue = afMinDisplayValue
            mafMaxDisplayValue = afMaxDisplayValue
            mabParamUsesUnit = abParamUsesUnit
            manEnumCount = anEnumCount
            manEnumValues = anEnumValues
            masEnumNames = asEnumNames
            If mbParamOptimizationSet = False Then
                ' The increment and flag arrays are sized from mnNumParameters, while min and max
                ' are sized from the passed arrays. Initializing the parameters first keeps these
                ' sizes in agreement.
                ReDim mafParamIncValue(mnNumParameters - 1)
                ReDim mabParamOptimized(mnNumParameters - 1)
                ReDim mafParamOptimize(mnNumParameters - 1)
                ReDim mafParamMinValue(afMinDisplayValue.Length - 1)
                ReDim mafParamMaxValue(afMaxDisplayValue.Length - 1)
                ' Array.Copy gives the optimization ranges their own storage, so later
                ' SetParameterMinValue calls leave the display range alone.
                Array.Copy(afMinDisplayValue, mafParamMinValue, afMinDisplayValue.Length)
                Array.Copy(afMaxDisplayValue, mafParamMaxValue, afMaxDisplayValue.Length)
                Dim nParam As Integer
                For nParam = 0 To mnNumParameters - 1
                    ' String parameters keep increment 0. When manParamType is Nothing, every
                    ' parameter is treated as numeric.
                    If (manParamType Is Nothing) OrElse (manParamType(nParam) <> enuParamType.enuParamTypeString) Then
                        mafParamIncValue(nParam) = 1
                        mabParamOptimized(nParam) = False
                    End If
                Next nParam
            End If
            ' Setting this flag stops InitializeParameters from replacing these ranges with
            ' generated defaults.
            mbParamDisplaySet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue As Single(), _
                                                              ByVal afMaxDisplayValue As Single(), _
                                                              ByVal abParamUsesUnit As Boolean())
        Dim sNativeInfo As String = String.Empty
        Try
            ' Without enumeration tables, manEnumCount becomes Nothing, so ParameterDisplayEnum
            ' reports no choices for any parameter.
            InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue As Single(), _
                                                             ByVal afMaxDisplayValue As Single())
        Dim sNativeInfo As String = String.Empty
        Try
            ' Unit flags of Nothing make ParameterUsesUnit return False for every index.
            InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, Nothing, Nothing, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Allows changes without losing old values
    Public Overridable Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, _
                                                              ByVal fMinDisplayValue As Single, _
                                                              ByVal fMaxDisplayValue As Single)
        ' Grows both display arrays to at least nParamID + 1 before writing. For example, lengths
        ' 2 with nParamID 3 become 4, and slot 2 reads 0 until it is set. The current arrays then
        ' pass through the array overload, which re-derives optimization ranges only while
        ' mbParamOptimizationSet is False. Both display arrays must already exist; the empty
        ' arrays left by ResetParameters are enough.
        Dim sNativeInfo As String = String.Empty
        Try
            If nParamID >= mafMinDisplayValue.Length OrElse nParamID >= mafMaxDisplayValue.Length Then
                ReDim Preserve mafMinDisplayValue(nParamID)
                ReDim Preserve mafMaxDisplayValue(nParamID)
            End If
            mafMinDisplayValue(nParamID) = fMinDisplayValue
            mafMaxDisplayValue(nParamID) = fMaxDisplayValue
            InitializeParameterDisplaySettings(mafMinDisplayValue, mafMaxDisplayValue, mabParamUsesUnit, manEnumCount, manEnumValues, masEnumNames)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''------------------------------------------------------------------------------------------------------------------------------------------
    '' Adds or replaces a single parameter; the number of parameters grows as needed.
    '' Afterwards the complete parameter set is initialized again.
    ''------------------------------------------------------------------------------------------------------------------------------------------
    Public Overridable Sub InitializeParameters(ByVal nParamID As Integer, _
                                                ByVal sParamName As String, _
                                                ByVal nParamType As enuParamType, _
                                                ByVal fParamFixValue As Single)
        ' Growing uses ReDim Preserve, so existing entries stay and skipped indexes get Nothing
        ' names, the first enuParamType value and 0. Example: with 2 parameters and nParamID 4,
        ' the arrays grow to 5 and entries 2 and 3 are blank. The full overload then rebuilds
        ' mafParamValue from the fixed values, replacing any earlier current values.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Increase num of parameters if necessary
            If nParamID >= mnNumParameters Then
                mnNumParameters = nParamID + 1
                ReDim Preserve masParamName(mnNumParameters - 1), manParamType(mnNumParameters - 1), mafParamFixValue(mnNumParameters - 1), mafParamValue(mnNumParameters - 1)
            End If

            masParamName(nParamID) = sParamName
            manParamType(nParamID) = nParamType
            mafParamFixValue(nParamID) = fParamFixValue
            mafParamValue(nParamID) = fParamFixValue

            InitializeParameters(mnNumParameters, masParamName, manParamType, mafParamFixValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub InitializeParameters(ByVal nNumParameters As Integer, _
                                                ByVal asParamName As String(), _
                                                ByVal anParamType As enuParamType(), _
                                                ByVal afParamFixValue As Single())
        ' Stores names, types and fixed values by reference, sets each current value to its fixed
        ' value, and fills display and optimization ranges from InitializeMinMaxIncArray wherever
        ' they are not already set. A group whose flag is unset is filled for all parameters. A
        ' set group is only resized, with defaults written into newly added trailing slots. String
        ' parameters are skipped throughout. afParamFixValue needs nNumParameters entries.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Declare temporary values
            Dim nParam As Integer
            Dim afMin() As Single = Nothing
            Dim afMax() As Single = Nothing
            Dim afInc() As Single = Nothing

            ' Store parameters
            mnNumParameters = nNumParameters
            masParamName = asParamName
            manParamType = anParamType
            mafParamFixValue = afParamFixValue
            ' This is a fresh array, so previous current values are discarded. String entries stay
            ' 0, since their text is kept in masParamValueString.
            ReDim mafParamValue(nNumParameters - 1)
            For nParam = 0 To mnNumParameters - 1
                If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                    mafParamValue(nParam) = mafParamFixValue(nParam)
                End If
            Next nParam
            ' Get MinMaxinc array if display or optimizationvalues are not set
            InitializeMinMaxIncArray(anParamType, afMin, afMax, afInc)

            ' Set display and optimization values
            If mbParamDisplaySet = False Or mbParamOptimizationSet = False Then

                'The code, which sets Min, Max and display value
                If mbParamDisplaySet = False Then
                    ' Display ranges have not been given yet, so all of them are overwritten with
                    ' the generated defaults.
                    ReDim mafMinDisplayValue(mnNumParameters - 1)
                    ReDim mafMaxDisplayValue(mnNumParameters - 1)
                    For nParam = 0 To mnNumParameters - 1
                        If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                            mafMinDisplayValue(nParam) = afMin(nParam)
                            mafMaxDisplayValue(nParam) = afMax(nParam)
                        End If
                    Next nParam

                ElseIf mafMinDisplayValue.Length <> mnNumParameters Then
                    ' Display ranges are set but sized for a different count, and ReDim Preserve
                    ' keeps the explicit ranges of existing parameters. Example: 3 stored ranges
                    ' and 5 parameters keep slots 0 to 2, while slots 3 and 4 get defaults. A
                    ' smaller count simply truncates.
                    Dim nSizeBefore As Integer = mafMinDisplayValue.Length
                    ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                    ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
                    If nSizeBefore < mnNumParameters Then
                        For nParam = nSizeBefore To mnNumParameters - 1
                            If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                                mafMinDisplayValue(nParam) = afMin(nParam)
                                mafMaxDisplayValue(nParam) = afMax(nParam)
                            End If
                        Next nParam
                    End If

                End If

                ' Optimization ranges have not been given yet, so all five arrays are rebuilt and
                ' no parameter is marked for optimization.
                If Not mbParamOptimizationSet Then
                    'The code, which sets Inc, Min, Max, Optimize and Boolean optimized
                    ReDim mafParamIncValue(mnNumParameters - 1)
                    ReDim mabParamOptimized(mnNumParameters - 1)
                    ReDim mafParamOptimize(mnNumParameters - 1)
                    ReDim mafParamMinValue(mnNumParameters - 1)
                    ReDim mafParamMaxValue(mnNumParameters - 1)
                    For nParam = 0 To mnNumParameters - 1
                        If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                            mafParamIncValue(nParam) = afInc(nParam)
                            mabParamOptimized(nParam) = False
                            'The code, which sets OptimizationMin, OptimizationMax, Minvalue and MaxValue
                            mafParamMinValue(nParam) = afMin(nParam)
                            mafParamMaxValue(nParam) = afMax(nParam)
                        End If
                    Next nParam

                End If

            ElseIf mbParamDisplaySet AndAlso mbParamOptimizationSet Then
                'The code, which sets Min, Max and display value
                If mafMinDisplayValue.Length <> mnNumParameters Then
                    ' Both groups are set, so display ranges get the same resize-and-fill
                    ' treatment as above.
                    Dim nSizeBefore As Integer = mafMinDisplayValue.Length
                    ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                    ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
                    If nSizeBefore < mnNumParameters Then
                        For nParam = nSizeBefore To mnNumParameters - 1
                            If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                                mafMinDisplayValue(nParam) = afMin(nParam)
                                mafMaxDisplayValue(nParam) = afMax(nParam)
                            End If
                        Next nParam
                    End If

                End If

                ' Only the increment array's length is tested. The other four optimization arrays
                ' are resized alongside it on the assumption that they share its length.
                If mafParamIncValue.Length <> mnNumParameters Then
                    'The code, which sets Inc, Min, Max, Optimize and Boolean optimized
                    Dim nSizeBefore As Integer = mafParamIncValue.Length
                    ReDim Preserve mafParamIncValue(mnNumParameters - 1)
                    ReDim Preserve mabParamOptimized(mnNumParameters - 1)
                    ReDim Preserve mafParamOptimize(mnNumParameters - 1)
                    ReDim Preserve mafParamMinValue(mnNumParameters - 1)
                    ReDim Preserve mafParamMaxValue(mnNumParameters - 1)
                    If nSizeBefore < mnNumParameters Then
                        For nParam = nSizeBefore To mnNumParameters - 1
                            If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                                mafParamIncValue(nParam) = afInc(nParam)
                                mabParamOptimized(nParam) = False
                                'The code, which sets OptimizationMin, OptimizationMax, Minvalue and MaxValue
                                mafParamMinValue(nParam) = afMin(nParam)
                                mafParamMaxValue(nParam) = afMax(nParam)
                            End If
                        Next nParam
                    End If
                End If
            End If

            mbParamSet = True ' set this to true at the very end so no other properties can been set without parameters being set
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Derives a default min, max and increment per numeric parameter from its fixed value, in four
    ''' bands. Below 1 gives 0 to 1 by 0.25. Below 10 gives 1 to 50 by 10. Below 100 gives 1 to 100
    ''' by 25. Otherwise the range is 1 to twice the value, stepped by a quarter of that. Example:
    ''' fixed 105 gives max 210, and 210 / 4 = 52.5 rounds to the even 52 under CInt. The ByRef
    ''' arrays are replaced, and string entries stay 0.
    ''' </summary>
    Public Overridable Sub InitializeMinMaxIncArray(ByVal anParamType As enuParamType(), _
                                                    ByRef afMin As Single(), _
                                               ByRef afMax As Single(), _
                                               ByRef afInc As Single())
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nParam As Integer
            'This function analyzes the parameter, the default value is assigned with and generates
            'min, max and inc, so it is ensured, that there is any change possible! 
            ReDim afMin(mnNumParameters - 1)
            ReDim afMax(mnNumParameters - 1)
            ReDim afInc(mnNumParameters - 1)
            For nParam = 0 To mnNumParameters - 1
                If (anParamType Is Nothing) OrElse (anParamType(nParam) <> enuParamType.enuParamTypeString) Then
                    ' Zero and negative fixed values fall into this lowest band as well.
                    If mafParamFixValue(nParam) < 1 Then
                        afMin(nParam) = 0
                        afMax(nParam) = 1
                        afInc(nParam) = 0.25
                    ElseIf mafParamFixValue(nParam) < 10 Then
                        afMin(nParam) = 1
                        afMax(nParam) = 50
                        afInc(nParam) = 10
                    ElseIf mafParamFixValue(nParam) < 100 Then
                        afMin(nParam) = 1
                        afMax(nParam) = 100
                        afInc(nParam) = 25
                    Else
                        afMin(nParam) = 1
                        afMax(nParam) = mafParamFixValue(nParam) * 2
                        afInc(nParam) = CInt(afMax(nParam) / 4)
                    End If
                End If
            Next nParam
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Public to not break other code, although protected would be preferable.
    Public Overridable Sub InitializeParametersString(ByVal nNumParametersString As Integer, _
                                                      ByVal anParamIndexString As Integer(), _
                                                      ByVal asParamFixValueString As String())
        ' Sets up string parameters separately from the numeric arrays, with anParamIndexString
        ' mapping each string slot to its overall parameter index. Current values start as a Clone
        ' of the fixed values, which is a separate array, so ParameterValueString writes never
        ' reach ParameterFixedValueString. The fixed array itself is kept by reference, and counts
        ' and lengths are not cross-checked.
        Dim sNativeInfo As String = String.Empty
        Try
            mnNumParametersString = nNumParametersString
            manParamIndexString = anParamIndexString
            masParamValueString = If(asParamFixValueString Is Nothing, Nothing, CType(asParamFixValueString.Clone(), String()))
            masParamFixValueString = asParamFixValueString
            mbParamStringSet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates one parameter's optimization range in place, then reapplies the whole arrays through
    ''' the array overload, which marks optimization as set. An nParamID at or beyond
    ''' mnNumParameters skips the update, but the arrays are still reapplied and mafParamOptimize is
    ''' still reset. The four arrays must already exist, for example from InitializeParameters.
    ''' </summary>
    Public Overridable Sub InitializeOptimization(ByVal nParamID As Integer, ByVal fParamMinValue As Single, ByVal fParamMaxValue As Single, ByVal fParamIncValue As Single, ByVal bParamOptimized As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            If nParamID < mnNumParameters Then

                mafParamMinValue(nParamID) = fParamMinValue
                mafParamMaxValue(nParamID) = fParamMaxValue
                mafParamIncValue(nParamID) = fParamIncValue
                mabParamOptimized(nParamID) = bParamOptimized
            End If

            InitializeOptimization(mafParamMinValue, mafParamMaxValue, mafParamIncValue, mabParamOptimized)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the four arrays by reference. If no display ranges were given yet, the display min and
    ''' max become the same array objects as the optimization min and max, so a later
    ''' SetParameterMinValue also moves ParameterDisplayMin.
    ''' </summary>
    Public Overridable Sub InitializeOptimization(ByVal afParamMinValue As Single(), ByVal afParamMaxValue As Single(), ByVal afParamIncValue As Single(), ByVal abParamOptimized As Boolean())
        Dim sNativeInfo As String = String.Empty
        Try
            mafParamMinValue = afParamMinValue
            mafParamMaxValue = afParamMaxValue
            mafParamIncValue = afParamIncValue
            mabParamOptimized = abParamOptimized

            'give back a Min/Max array. However this should be replaced by a IMPLICIT call (MinMaxIncArray) in Parameters
            If mbParamDisplaySet = False Then
                mafMinDisplayValue = afParamMinValue
                mafMaxDisplayValue = afParamMaxValue
            End If


            ' Reallocated on every call, so all current optimization values return to 0.
            ReDim mafParamOptimize(mnNumParameters - 1)

            ' Once this is set, InitializeParameters only resizes the optimization arrays, and the
            ' array form of InitializeParameterDisplaySettings stops overwriting them.
            mbParamOptimizationSet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    '<- INITIALIZATION ------------------------------------------------------------------------

    '-> LIBRARY-PROPERTIES --------------------------------------------------------------------
    Public Overridable ReadOnly Property LibraryID() As Integer Implements INSPlottable.LibraryID
        Get
            ' An attached library overrides the stored id. The id given to InitializeDescription
            ' matters only for plottables without a library.
            Dim sNativeInfo As String = String.Empty
            Try
                If moLibrary IsNot Nothing Then
                    LibraryID = moLibrary.LibraryID
                Else
                    LibraryID = mnLibraryId
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    Public Overridable ReadOnly Property Proprietary() As Boolean Implements INSPlottable.Proprietary
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Same precedence as LibraryID: the library's flag wins over mbProprietary as set
                ' by MakeProperietary.
                If moLibrary IsNot Nothing Then
                    Proprietary = moLibrary.Proprietary
                Else
                    Proprietary = mbProprietary
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Cloud() As Boolean Implements INSPlottable.Cloud
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Cloud = mbCloud
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Heatmap() As Boolean Implements INSPlottable.Heatmap
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Heatmap = mbHeatMap
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Has no Implements clause, so it is reached only through CPlottableBase and not through
    ''' INSPlottable.
    ''' </summary>
    Public Overridable ReadOnly Property MarketVision() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MarketVision = mbMarketVision
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Property Hidden() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Hidden = mbHidden
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbHidden = value
        End Set
    End Property

    '<- LIBRARY-PROPERTIES --------------------------------------------------------------------

    '-> DESCRIPTION ---------------------------------------------------------------------------
    Public Overridable ReadOnly Property MenuCategory() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Same precedence as LibraryID, with the test written the other way round: the
                ' library's category wins whenever a library is attached.
                If moLibrary Is Nothing Then
                    MenuCategory = msMenuCategory
                Else
                    MenuCategory = moLibrary.MenuCategory
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Compare uses this as its second key, after PlotType.
    ''' </summary>
    Public Overridable ReadOnly Property Name() As String Implements INSPlottable.Name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Name = msName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Raw legend text without the parameter list; ShortNameParam is the variant that appends the
    ''' list.
    ''' </summary>
    Public Overridable ReadOnly Property ShortName() As String Implements INSPlottable.ShortName
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ShortName = msShortName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Sub Dispose1() Implements INSPlottable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            ' INSPlottable's Dispose maps here and calls the overridable Dispose, so subclass
            ' overrides also apply through the interface.
            Me.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Set by the InitializeDescription overload that takes sAbbreviation, or by a subclass writing
    ''' msAbbreviation; otherwise it is Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property Abbreviation() As String Implements INSPlottable.Abbreviation
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Abbreviation = msAbbreviation
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Builds the legend text from msShortName and the current parameters. For example, "SMA" with
    ''' values 14 and 2 gives "SMA (14, 2)". A heatmap parameter shows its sweep instead, "6 to 50"
    ''' with MakeHeatmap's defaults. An empty or Nothing short name, or zero parameters, returns
    ''' msShortName unchanged.
    ''' </summary>
    Public Overridable ReadOnly Property ShortNameParam() As String Implements INSPlottable.ShortNameParam
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sShortName As String

                sShortName = msShortName

                ' Add parameter-list
                If sShortName IsNot Nothing AndAlso sShortName.Length > 0 AndAlso mnNumParameters > 0 Then
                    sShortName &= " ("
                    Dim nParam As Integer
                    For nParam = 0 To mnNumParameters - 1
                        If mbHeatMap AndAlso nParam = mnHeatmapParameterIndex Then
                            sShortName &= CStr(mfHeatmapParameterMinimum) & " to " & CStr(mfHeatmapParameterMaximum)
                        Else
                            sShortName &= GetParamValue(nParam)
                        End If
                        If nParam < mnNumParameters - 1 Then
                            sShortName &= ", "
                        End If
                    Next nParam
                    sShortName &= ")"
                End If

                ShortNameParam = sShortName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Picks the text for one parameter by its type. String parameters go through the index map,
    ''' and enums use their choice name, which is Nothing if the value matches no choice. Anything
    ''' else is the Single value, converted implicitly to text under Option Strict Off. manParamType
    ''' must cover nIndex.
    ''' </summary>
    Private Function GetParamValue(ByVal nIndex As Integer) As String
        Select Case manParamType(nIndex)
            Case enuParamType.enuParamTypeString
                GetParamValue = ParameterValueString(nIndex)
            Case enuParamType.enuParamTypeEnum
                GetParamValue = ParameterValueEnum(nIndex)
            Case Else
                GetParamValue = ParameterValue(nIndex)
        End Select
    End Function

    Public Overridable ReadOnly Property Summary() As String Implements INSPlottable.Summary
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' InitializeDescription resets msSummary to an empty string, so a different
                ' summary has to be written into the field after that call.
                Summary = msSummary
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Description() As String Implements INSPlottable.Description
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Description = msDescription
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Property Enabled() As Boolean Implements INSPlottable.Enabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Enabled = mbEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbEnabled = Value
        End Set
    End Property

    Public Overridable Property Parent() As CSystemPlotBase Implements INSPlottable.Parent
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Parent = moParent
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As CSystemPlotBase)
            moParent = value
        End Set
    End Property

    Public Overridable Property CrosshairValue() As Single Implements INSPlottable.CrosshairValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CrosshairValue = mfCrosshairValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfCrosshairValue = value
        End Set
    End Property
    '<- DESCRIPTION ---------------------------------------------------------------------------

    '-> SYMBOL---------------------------------------------------------------------------
    ' Selects a symbol in a series
    Public Overridable Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements INSPlottable.SetSymbol
        ' Only records the symbol and does not touch any data provider. Clearing mbSymbolResolved
        ' makes the next AdjustDP look the symbol up and replace the data reference, even if the
        ' same symbol is set twice. AdjustDP reads sSymbol.Length, so "no symbol" must be passed
        ' as an empty string.
        Dim sNativeInfo As String = String.Empty
        Try
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mbSymbolResolved = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub SetTimeframe(ByVal nTimeframe As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only stored. Compare uses it as a sort key after the symbol.
            mnTimeframe = nTimeframe
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub SetFixedTimeframe(ByVal sFixedTimeframe As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Stored text only. Compare does not include it among its keys.
            msFixedTimeframe = sFixedTimeframe
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub SetTimeframeMethod(ByVal nTimeframeMethod As enuHigherTimeframesMethod)
        Dim sNativeInfo As String = String.Empty
        Try
            mnTimeframeMethod = nTimeframeMethod
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable ReadOnly Property Symbol() As String Implements INSPlottable.Symbol
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The field starts as an empty string, so this returns Nothing only after
                ' SetSymbol was given Nothing.
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Country() As String Implements INSPlottable.Country
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' After a successful AdjustDP resolution, this holds the resolved country rather
                ' than the value SetSymbol received. The same holds for Exchange and SymbolType.
                Country = msCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Exchange() As String Implements INSPlottable.Exchange
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Exchange = msExchange
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property SymbolType() As enuSymbolType Implements INSPlottable.SymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymbolType = mnSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Not part of INSPlottable; Compare reads it as a sort key.
    ''' </summary>
    Public Overridable ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = mnTimeframe
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property FixedTimeframe() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                FixedTimeframe = msFixedTimeframe
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property TimeframeMethod() As enuHigherTimeframesMethod
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TimeframeMethod = mnTimeframeMethod
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Makes oDP serve this plottable's symbol and returns True on success; an empty symbol keeps
    ''' the caller's provider. On first use, the symbol is resolved through oDP.GetDPEx, which fills
    ''' in country, exchange and symbol type and acquires a data reference. If the result already
    ''' matches oDP, ignoring case, oDP stays. Otherwise oDP is replaced through ByRef with a
    ''' provider at the same periodicity and compression. A failed lookup returns False and leaves
    ''' oDP as it was.
    ''' </summary>
    Public Overridable Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oNewDP As CNSDPBase = Nothing

            ' empty symbol
            If msSymbol.Length = 0 Then
                AdjustDP = True
                Exit Function
            End If

            ' resolve symboltype etc. first
            If Not mbSymbolResolved Then
                ' Only the symbol name is given here. The country, exchange and type read back
                ' from the result then replace the values passed to SetSymbol.
                oNewDP = oDP.GetDPEx(msSymbol, "", "", enuSymbolType.enuSymbolTypeInvalid, oDP.Periodicity, oDP.Compression)
                If oNewDP Is Nothing Then
                    AdjustDP = False
                    Exit Function
                End If
                msCountry = oNewDP.Country
                msExchange = oNewDP.Exchange
                mnSymbolType = oNewDP.SymbolType
                ' Any older reference is freed before a new one is requested, so each plottable
                ' holds at most one reference.
                If moDataReference IsNot Nothing Then
                    goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
                    moDataReference = Nothing
                End If
                moDataReference = goIDataServer.GetDataReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing, Nothing)
                ' mbSymbolResolved stays False on this path, so the next call repeats the whole
                ' resolution. Country, exchange and type keep the values just read.
                If moDataReference Is Nothing Then
                    AdjustDP = False
                    Exit Function
                End If
                mbSymbolResolved = True
            End If

            ' adjust symbol if necessary
            If String.Compare(oDP.Symbol, msSymbol, True) = 0 And _
               String.Compare(oDP.Country, msCountry, True) = 0 And _
               String.Compare(oDP.Exchange, msExchange, True) = 0 And _
               oDP.SymbolType = mnSymbolType Then
                ' All four fields match, with the third String.Compare argument True meaning case
                ' is ignored, so the caller's provider already serves this symbol.
                AdjustDP = True
                Exit Function
            Else
                ' get DP for new symbol
                If oNewDP Is Nothing Then
                    ' oNewDP is still set when resolution happened in this same call, which avoids
                    ' a second lookup. Otherwise the stored, already resolved values are used.
                    oNewDP = oDP.GetDPEx(msSymbol, msCountry, msExchange, mnSymbolType, oDP.Periodicity, oDP.Compression)
                    If oNewDP Is Nothing Then
                        AdjustDP = False
                        Exit Function
                    End If
                End If
                ' Because the parameter is ByRef, the caller's variable now refers to the new
                ' provider.
                oDP = oNewDP
                AdjustDP = True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Translates a timeframe code, compared after ToUpper, into a display periodicity and a base
    ''' periodicity, each with compression 1. Every code except HD uses the same periodicity for
    ''' both, while HD pairs a Heikin-Ashi display with a daily base. The required pair is reset to
    ''' invalid and -1 on every call. An unknown code returns False and leaves the other four
    ''' outputs untouched.
    ''' </summary>
    Private Function ParseTimeframe(ByVal sTimeframe As String, _
                                    ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, _
                                    ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, _
                                    ByRef nRequiredPeriodicity As enuPeriodicity, ByRef nRequiredCompression As Short) As Boolean
        nRequiredPeriodicity = enuPeriodicity.enuPeriodInvalid
        nRequiredCompression = -1

        Select Case sTimeframe.ToUpper
            Case "D"
                nPeriodicity = enuPeriodicity.enuPeriodDaily
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = CShort(1)
            Case "W"
                nPeriodicity = enuPeriodicity.enuPeriodWeekly
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodWeekly
                nBaseCompression = CShort(1)
            Case "M"
                nPeriodicity = enuPeriodicity.enuPeriodMonthly
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodMonthly
                nBaseCompression = CShort(1)
            Case "Q"
                nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodQuarterly
                nBaseCompression = CShort(1)
            Case "Y"
                nPeriodicity = enuPeriodicity.enuPeriodYearly
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodYearly
                nBaseCompression = CShort(1)
            Case "HD" ' HD stands for Heikin-Ashi
                nPeriodicity = enuPeriodicity.enuPeriodHeikinAshi
                nCompression = CShort(1)
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = CShort(1)
            Case Else
                Return False
        End Select

        Return True
    End Function

    '<- SYMBOL---------------------------------------------------------------------------


    '-> LINES ---------------------------------------------------------------------------------
    Default Public Overridable Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            ' As the Default property, obj(i) on a CPlottableBase reads or writes this entry.
            ' Values are Win32 integers, unlike LineColor, which converts to and from Color. The
            ' setter has no Try block, so an index error there propagates to the caller.
            Dim sNativeInfo As String = String.Empty
            Try
                LineColorChanged = manLineColorChanged(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            manLineColorChanged(nIndex) = Value
        End Set
    End Property
    Public Overridable Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Reads the separately kept width. LineWidth and Compare keep reading
                ' manLineWidth.
                LineWidthChanged = manLineWidthChanged(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nWidth As Short)
            manLineWidthChanged(nIndex) = nWidth
        End Set
    End Property
    Public Overridable Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineStyleChanged = manLineStyleChanged(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyleChanged(nIndex) = nStyle
        End Set
    End Property
    Public Overridable ReadOnly Property NumLines() As Integer Implements INSPlottable.NumLines
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Holds the count stored by InitializeDisplaySettings, or 0 after ResetLines.
                ' SetLineName does not change it.
                NumLines = mnNumLines
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property LineName(ByVal nIndex As Integer) As String Implements INSPlottable.LineName
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Default names are used when no line names have been set
                If masLineName IsNot Nothing Then
                    ' Once any names exist, every index must fall within masLineName. SetLineName
                    ' grows the array as needed.
                    LineName = masLineName(nIndex)
                Else
                    ' Generated names cover indexes 0 to 8, then switch to a numeric form; index 9
                    ' gives "9-th Line".
                    Select Case nIndex
                        Case 0
                            LineName = "First Line"
                        Case 1
                            LineName = "Second Line"
                        Case 2
                            LineName = "Third Line"
                        Case 3
                            LineName = "Fourth Line"
                        Case 4
                            LineName = "Fifth Line"
                        Case 5
                            LineName = "Sixth Line"
                        Case 6
                            LineName = "Seventh Line"
                        Case 7
                            LineName = "Eighth Line"
                        Case 8
                            LineName = "Nineth Line"
                        Case Else
                            LineName = nIndex.ToString & "-th Line"
                    End Select
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' A write-only indexed setter that grows masLineName with ReDim Preserve when nIndex is past
    ''' its end. For example, length 2 and nIndex 4 give length 5, with entries 2 and 3 Nothing.
    ''' Starting from Nothing, it creates nIndex + 1 names, after which LineName stops generating
    ''' names for every line. mnNumLines is not changed.
    ''' </summary>
    Public Overridable WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            Dim sNativeInfo As String = String.Empty
            Try
                If masLineName IsNot Nothing Then
                    If nIndex < masLineName.Length Then
                        masLineName(nIndex) = sName
                    Else
                        ReDim Preserve masLineName(nIndex)
                        masLineName(nIndex) = sName
                    End If
                Else
                    ReDim masLineName(nIndex)
                    masLineName(nIndex) = sName
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    Public Overridable ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Converts the stored Win32 integer back to a Color. The result is opaque whatever
                ' alpha was passed to InitializeDisplaySettings.
                LineColorDefault = Drawing.ColorTranslator.FromWin32(manLineColorDefault(nIndex))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyleDefault
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineStyleDefault = manLineStyleDefault(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidthDefault
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineWidthDefault = manLineWidthDefault(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Property LineColor(ByVal nIndex As Integer) As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineColor = Drawing.ColorTranslator.FromWin32(manLineColor(nIndex))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Color)
            ' Stores ToWin32 of the color, which loses alpha: a half-transparent red reads back as
            ' opaque red.
            manLineColor(nIndex) = Drawing.ColorTranslator.ToWin32(nColor)
        End Set
    End Property
    Public Overridable Property LineProperty(ByVal nIndex As Integer) As GivenProperty
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' manPlotProperty is sized only by InitializeDisplaySettings, so the index must
                ' fall within the line count set there.
                LineProperty = manPlotProperty(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nProperty As GivenProperty)
            manPlotProperty(nIndex) = nProperty
        End Set
    End Property
    Public Overridable Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LineStyle = manLineStyle(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nIndex) = nLineStyle
        End Set
    End Property

    Public Overridable Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidth
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Reads the active width, which is what Compare uses, rather than the default or
                ' Changed value.
                LineWidth = manLineWidth(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nIndex) = nLineWidth
        End Set
    End Property

    Public Overridable ReadOnly Property DescriptiveImage() As Image
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The image passed to InitializeDisplaySettings, held by reference. Every shorter
                ' overload passes Nothing.
                DescriptiveImage = moDescriptiveImage
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineColor() As Integer()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the live array, not a copy, so writing into it changes LineColor and
                ' what Compare sees. ArrLineStyle and ArrLineWidth behave the same way.
                ArrLineColor = manLineColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineStyle() As enuLineStyle()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrLineStyle = manLineStyle
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineWidth() As Short()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrLineWidth = manLineWidth
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    '<- LINES ---------------------------------------------------------------------------------

    '-> PARAMETERS ----------------------------------------------------------------------------
    ' Displays Enumerated Variables
    Public Overridable Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        ' Hands out the enumeration values and names of parameter nIndex through the ByRef
        ' arguments and returns the number of valid choices. When manEnumCount is set,
        ' manEnumValues and masEnumNames need entries for nIndex as well. When it is Nothing, both
        ' outputs become Nothing and the count is 0 for any index. The returned arrays are the
        ' stored ones, not copies.
        Dim sNativeInfo As String = String.Empty
        Try
            If manEnumCount IsNot Nothing Then
                anValues = manEnumValues(nIndex)
                asNames = masEnumNames(nIndex)
                ParameterDisplayEnum = manEnumCount(nIndex)
            Else
                anValues = Nothing
                asNames = Nothing
                ParameterDisplayEnum = 0
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Minimum display value; falls back to the optimization minimum when no display values are set
    Public Overridable ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMin
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only a Nothing array takes the fallback. ResetParameters leaves the display
                ' arrays empty rather than Nothing, so the fallback is not taken after it.
                If mafMinDisplayValue Is Nothing Then
                    ParameterDisplayMin = ParameterMinValue(nIndex)
                Else
                    ParameterDisplayMin = mafMinDisplayValue(nIndex)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMax
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Same fallback as ParameterDisplayMin, here to the optimization maximum.
                If mafMaxDisplayValue Is Nothing Then
                    ParameterDisplayMax = ParameterMaxValue(nIndex)
                Else
                    ParameterDisplayMax = mafMaxDisplayValue(nIndex)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterUsesUnit
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' With no unit flags given, every parameter reports that it uses no unit.
                If mabParamUsesUnit Is Nothing Then
                    ParameterUsesUnit = False
                Else
                    ParameterUsesUnit = mabParamUsesUnit(nIndex)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean Implements INSPlottable.ValidParameters
        Dim sNativeInfo As String = String.Empty
        Try
            ' The base version accepts every parameter set and leaves sErrorDescription untouched.
            ' It is Overridable, so a subclass can add its own checks.
            ValidParameters = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    Public Overridable Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumParameters = mnNumParameters
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Changes only the count while the parameter arrays keep their length, so anything
            ' looping to NumParameters needs arrays at least that long.
            mnNumParameters = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Skipped indexes created by the single-parameter InitializeParameters read
                ' Nothing here.
                ParameterName = masParamName(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Overridable ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Until the full InitializeParameters has finished, every index reports Float,
                ' even one past the array end. Compare and SupportsHeatmap therefore treat an
                ' uninitialized plottable's parameters as numeric.
                If Not mbParamSet Then
                    ParameterType = enuParamType.enuParamTypeFloat
                Else
                    ParameterType = manParamType(nIndex)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property


    'This sets the display values. For more a parameter update is necessary!
    Public Overridable Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only the fixed value changes. The current value in mafParamValue and all ranges stay
            ' as they are until InitializeParameters runs again.
            mafParamFixValue(nIndex) = fValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overridable ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterFixedValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ParameterFixedValue = mafParamFixValue(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get


    End Property
    Public Overridable ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the live array by reference, so a caller's writes change the fixed
                ' values.
                ArrayParameterFixedValue = mafParamFixValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ParameterValue = mafParamValue(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' Writes the current value only; the fixed value and ranges are unchanged.
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live array. The setter instead copies the values in, resizing when
    ''' the lengths differ, so the caller's array stays separate. For example, a 3-element array
    ''' assigned while 2 values are stored leaves 3 slots. mafParamValue must exist before the
    ''' setter runs.
    ''' </summary>
    Public Overridable Property ArrParameterValue() As Single()
        Get
            ArrParameterValue = mafParamValue
        End Get
        Set(ByVal Value As Single())
            Dim sNativeInfo As String = String.Empty
            Try
                If mafParamValue.Length <> Value.Length Then
                    ReDim mafParamValue(Value.Length - 1)
                End If
                Array.Copy(Value, mafParamValue, Value.Length)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter searches parameter nIndex's choices for the one whose value equals the current
    ''' value and returns its name, or Nothing if none matches. The setter finds a choice by name
    ''' and stores its value; an unknown name leaves the value unchanged. Example: values {0, 1, 2}
    ''' named {"A", "B", "C"} with current value 1 give "B".
    ''' </summary>
    Public Overridable Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nValueIndex As Integer

                For nValueIndex = 0 To manEnumCount(nIndex) - 1
                    ' The Integer choice value is compared with the Single current value, so a
                    ' fractional current value matches no choice.
                    If manEnumValues(nIndex)(nValueIndex) = mafParamValue(nIndex) Then
                        ParameterValueEnum = masEnumNames(nIndex)(nValueIndex)
                        Exit Property
                    End If
                Next nValueIndex
                ParameterValueEnum = Nothing
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            Dim nValueIndex As Integer
            For nValueIndex = 0 To manEnumCount(nIndex) - 1
                If masEnumNames(nIndex)(nValueIndex) = sValue Then
                    mafParamValue(nIndex) = manEnumValues(nIndex)(nValueIndex)
                    Exit Property
                End If
            Next nValueIndex
        End Set
    End Property

    ''' <summary>
    ''' Translates the overall parameter index into a string slot through manParamIndexString and
    ''' reads that slot. Example: string parameters at overall indexes 1 and 3 give the map {1, 3},
    ''' so nIndex 3 reads slot 1. nIndex must be present in the map; the loop stops with nParamIndex
    ''' at the match.
    ''' </summary>
    Public Overridable Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterValueString
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nParamIndex As Integer
                For nParamIndex = 0 To mnNumParametersString - 1
                    If manParamIndexString(nParamIndex) = nIndex Then
                        Exit For
                    End If
                Next nParamIndex
                ParameterValueString = masParamValueString(nParamIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            ' Uses the same lookup as the getter and writes only the working value, never the
            ' fixed text.
            Dim nParamIndex As Integer
            For nParamIndex = 0 To mnNumParametersString - 1
                If manParamIndexString(nParamIndex) = nIndex Then
                    Exit For
                End If
            Next nParamIndex
            masParamValueString(nParamIndex) = sValue
        End Set
    End Property
    Public Overridable ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterFixedValueString
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Same index-map lookup, here over the fixed texts given to
                ' InitializeParametersString.
                Dim nParamIndex As Integer
                For nParamIndex = 0 To mnNumParametersString - 1
                    If manParamIndexString(nParamIndex) = nIndex Then Exit For
                Next nParamIndex
                ParameterFixedValueString = masParamFixValueString(nParamIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the parameter list with a leading space, such as " (14, 2)", or "" when there are no
    ''' parameters, so it can be appended directly to a name. Numbers use Single.ToString, enums
    ''' their choice name, strings their current text, and the heatmap parameter its sweep, such as
    ''' "6 to 50".
    ''' </summary>
    Public Overridable Function ParametersDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sParameters As String
            Dim nParamIndex As Integer

            ' Analyze parameters and return "" if no parameters are set
            sParameters = ""
            If mnNumParameters = 0 Then
                ParametersDescription = ""
                Exit Function
            End If

            ' Every iteration appends ", ". With at least one parameter, the last two characters
            ' are always that separator, and the Substring below removes exactly them.
            For nParamIndex = 0 To mnNumParameters - 1
                Select Case manParamType(nParamIndex)
                    Case enuParamType.enuParamTypeString
                        sParameters &= ParameterValueString(nParamIndex) & ", "
                    Case enuParamType.enuParamTypeEnum
                        sParameters &= ParameterValueEnum(nParamIndex) & ", "
                    Case Else
                        If mbHeatMap AndAlso (mnHeatmapParameterIndex = nParamIndex) Then
                            sParameters &= mfHeatmapParameterMinimum.ToString & " to " & mfHeatmapParameterMaximum.ToString & ", "
                        Else
                            sParameters &= mafParamValue(nParamIndex).ToString & ", "
                        End If
                End Select
            Next nParamIndex

            ' Build output-string
            sParameters = sParameters.Substring(0, sParameters.Length - 2)
            ParametersDescription = " (" & sParameters & ")"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '-> HEATMAP-PROPERTIES ---------------------------------------------------------------------
    Public Overridable Property HeatmapParameterIndex() As Integer Implements INSPlottable.HeatmapParameterIndex
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapParameterIndex = mnHeatmapParameterIndex
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nHeatmapParameterIndex As Integer)
            ' The index is not checked against NumParameters. If it is out of range,
            ' ShortNameParam and ParametersDescription simply treat no parameter as swept.
            mnHeatmapParameterIndex = nHeatmapParameterIndex
        End Set
    End Property


    Public Overridable Property HeatmapParameterMinimum() As Single Implements INSPlottable.HeatmapParameterMinimum
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapParameterMinimum = mfHeatmapParameterMinimum
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfHeatmapParameterMinimum = value
        End Set
    End Property

    Public Overridable Property HeatmapParameterMaximum() As Single Implements INSPlottable.HeatmapParameterMaximum
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapParameterMaximum = mfHeatmapParameterMaximum
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfHeatmapParameterMaximum = value
        End Set
    End Property

    Public Overridable Property HeatmapParameterIncrement() As Single Implements INSPlottable.HeatmapParameterIncrement
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapParameterIncrement = mfHeatmapParameterIncrement
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Single)
            mfHeatmapParameterIncrement = value
        End Set
    End Property

    Public Overridable Property HeatmapLowColor() As Color Implements INSPlottable.HeatmapLowColor
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapLowColor = moHeatmapLowColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Color)
            moHeatmapLowColor = value
        End Set
    End Property

    Public Overridable Property HeatmapMiddleColor() As Color Implements INSPlottable.HeatmapMiddleColor
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapMiddleColor = moHeatmapMiddleColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Color)
            moHeatmapMiddleColor = value
        End Set
    End Property

    Public Overridable Property HeatmapHighColor() As Color Implements INSPlottable.HeatmapHighColor
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HeatmapHighColor = moHeatmapHighColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Color)
            moHeatmapHighColor = value
        End Set
    End Property
    '<- HEATMAP-PROPERTIES ---------------------------------------------------------------------

    '-> MARKETVISION-PROPERTIES ----------------------------------------------------------------
    Public Overridable Property MTVBinMethod() As enuMTVisionBinMethod
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MTVBinMethod = mnMTVisionBinMethod
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nBinMethod As enuMTVisionBinMethod)
            mnMTVisionBinMethod = nBinMethod
        End Set
    End Property

    Public Overridable Property MTVBinMinimum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MTVBinMinimum = mfMTVBinMin
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fBinMin As Single)
            mfMTVBinMin = fBinMin
        End Set
    End Property

    Public Overridable Property MTVBinMaximum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MTVBinMaximum = mfMTVBinMax
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fBinMax As Single)
            mfMTVBinMax = fBinMax
        End Set
    End Property

    Public Overridable Property MTVBinNumbers() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MTVBinNumbers = mnMTVBinNumbers
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nBinNumbers As Integer)
            mnMTVBinNumbers = nBinNumbers
        End Set
    End Property

    Public Overridable Property MTVBinCustom() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MTVBinCustom = msMTVBinCustom
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sBinCustom As String)
            ' Free-form text that Compare orders with String.CompareOrdinal.
            msMTVBinCustom = sBinCustom
        End Set
    End Property
    '<- MARKETVISION-PROPERTIES ----------------------------------------------------------------

    '-> PARAMETER-OPTIMIZATION ----------------------------------------------------------------
    'This should set the display values. For more a parameter update is necessary!
    Public Overridable Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Writes the optimization minimum, not mafMinDisplayValue. The display range moves too
            ' only if InitializeOptimization made both fields refer to one array.
            mafParamMinValue(nIndex) = fValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'This should set the display values. For more a parameter update is necessary!
    Public Overridable Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Same as SetParameterMinValue, for the optimization maximum.
            mafParamMaxValue(nIndex) = fValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'This should set the display values. For more a parameter update is necessary!
    Public Overridable Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Stored only, and read back through ParameterIncrementValue and
            ' ArrayParameterIncrementValue.
            mafParamIncValue(nIndex) = fValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'This should set the display values. For more a parameter update is necessary!
    Public Overridable Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The array must already exist, for example from InitializeParameters; the flag starts
            ' False for every parameter.
            mabParamOptimized(nIndex) = bOptimized
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'This sets the current optimizing value
    Public Overridable Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Writes the same slot that ParameterOptimizeValue reads. That slot returns to 0
            ' whenever InitializeOptimization reallocates the array.
            mafParamOptimize(nIndex) = fValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMinValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This optimization minimum is also what ParameterDisplayMin falls back to.
                ParameterMinValue = mafParamMinValue(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    'To access all values easily, returns complete array 
    Public Overridable ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the live array, so writes go straight into the optimization minimums.
                ArrayParameterMinValue = mafParamMinValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    Public Overridable ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMaxValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ParameterMaxValue = mafParamMaxValue(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    'To access all values easily, returns complete array 
    Public Overridable ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrayParameterMaxValue = mafParamMaxValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property


    Public Overridable ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterIncrementValue
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The value is 0 for string parameters, 1 after the array form of
                ' InitializeParameterDisplaySettings, or the banded default from
                ' InitializeMinMaxIncArray.
                ParameterIncrementValue = mafParamIncValue(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    'To access all values easily, returns complete array 
    Public Overridable ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrayParameterIncrementValue = mafParamIncValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Current optimization value of a parameter
    Public Overridable Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ParameterOptimizeValue = mafParamOptimize(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            mafParamOptimize(nIndex) = fValue
        End Set
    End Property

    Public Overridable Property ArrayParameterOptimizeValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrayParameterOptimizeValue = mafParamOptimize
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single())
            ' Replaces the array reference outright, without copying it or checking its length.
            mafParamOptimize = Value
        End Set

    End Property

    Public Overridable ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterOptimized
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' False for every parameter until SetParameterOptimized or InitializeOptimization
                ' sets it.
                ParameterOptimized = mabParamOptimized(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Returns the whole array, so that callers can write the values
    ' of a strategy definition back in one step
    Public Overridable ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ArrayParameterOptimized = mabParamOptimized
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest afMaxParam value among parameters of type Period, rounded with CInt. The
    ''' running maximum starts at 0, so no Period parameters, or only values at or below 0, give 0.
    ''' Example: types {Period, Float, Period} with afMaxParam {20, 99, 50} give 50, because the
    ''' Float 99 is ignored. afMaxParam needs an entry per parameter; it is ByRef but is not
    ''' modified.
    ''' </summary>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam As Single()) As Integer
        Dim sNativeInfo As String = String.Empty
        Dim nParam As Integer
        Dim fMaxParam As Single
        Try
            ' The full InitializeParameters must have run, because manParamType is read directly
            ' below.
            If mbParamSet = False Then Throw New ApplicationException("WarmupPeriod called without to set the parameters first.")

            For nParam = 0 To mnNumParameters - 1
                If manParamType(nParam) = enuParamType.enuParamTypePeriod AndAlso afMaxParam(nParam) > fMaxParam Then
                    fMaxParam = afMaxParam(nParam)
                End If
            Next nParam

            WarmupPeriod = CInt(fMaxParam)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    '-> BASICS --------------------------------------------------------------------------------
    Public Overridable ReadOnly Property PlotType() As enuPlotType Implements INSPlottable.PlotType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Compare's first key. No member of this class assigns mnPlotType, so a subclass
                ' has to set it.
                PlotType = mnPlotType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Property RightClickGraph() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                RightClickGraph = mbRightClickGraph
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbRightClickGraph = Value
        End Set
    End Property

    Public Overridable ReadOnly Property SupportsHeatmap() As Boolean Implements INSPlottable.SupportsHeatmap
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim lC As Integer

                ' Returns True as soon as one parameter is Float, Integer or Period, and False
                ' when there are no parameters. Because it goes through ParameterType, any nonzero
                ' count gives True before the parameters are initialized.
                For lC = 0 To mnNumParameters - 1
                    If ParameterType(lC) = enuParamType.enuParamTypeFloat OrElse ParameterType(lC) = enuParamType.enuParamTypeInteger OrElse ParameterType(lC) = enuParamType.enuParamTypePeriod Then
                        SupportsHeatmap = True
                        Exit Property
                    End If
                Next

                SupportsHeatmap = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The base class allows MarketVision for every plottable; a subclass can override
                ' this.
                SupportsMarketVision = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' A heatmap plottable reports no timeframe support, and any other one does in the
                ' base class.
                SupportsTimeframe = Not Heatmap
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable Function CompareTo1(ByVal oPlottable As INSPlottable) As Integer Implements INSPlottable.CompareTo
        Dim sNativeInfo As String = String.Empty
        Try
            ' The interface argument is passed on as Object, so Compare's type test rejects any
            ' INSPlottable that is not a CPlottableBase.
            CompareTo1 = Compare(Me, oPlottable)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '<- BASICS --------------------------------------------------------------------------------

    '-> ADVANCED-FUNCTIONALITY CLASSIFIER -----------------------------------------------------
    ' Library property.
    'Parent Object. Null (empty) for indicators which do not belong to a library (e.g. CSystemSignals)
    Public Overridable Property Library() As CLibraryBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Attaching a library changes what LibraryID, Proprietary and MenuCategory return.
                Library = moLibrary
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As CLibraryBase)
            moLibrary = value
        End Set
    End Property


    Public Overridable Property DisplayCaption() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DisplayCaption = mbDisplayCaption
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbDisplayCaption = value
        End Set
    End Property

    Public Overridable ReadOnly Property SignalsBased() As Boolean Implements INSPlottable.SignalsBased
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SignalsBased = mbSignalsBased
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Compiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Always True in the base class.
                Compiled = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Marks a plottable as proprietary
    Public Overridable Sub MakeProperietary()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Has no visible effect through Proprietary while a library is attached, since the
            ' library's flag is returned instead.
            mbProprietary = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Property StrategyBlock() As CStrategyBlockBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                StrategyBlock = moStrategyBlock
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As CStrategyBlockBase)
            moStrategyBlock = value
        End Set
    End Property

    Public Overridable Property StrategyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                StrategyName = msStrategyName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            msStrategyName = value
        End Set
    End Property
    ' INSPlottable implementation
    Public Function WarmupPeriod1(ByRef afMaxParam() As Single) As Integer Implements INSPlottable.WarmupPeriod
        Dim sNativeInfo As String = String.Empty
        Try
            ' Interface entry point; it forwards to WarmupPeriod, so subclass overrides apply.
            WarmupPeriod1 = WarmupPeriod(afMaxParam)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    '--> Old Interface introduced with alpha version. These functions are faster 
    'than the CColor Functions so we keep them. They will provide full
    'compatibility with legacy code.
    Private ReadOnly Property INSPlottable_LineColorDefault(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColorDefault
        Get
            ' A private member reachable only through INSPlottable. It returns the default color
            ' as a Win32 integer, the same form manLineColorDefault already holds.
            INSPlottable_LineColorDefault = Drawing.ColorTranslator.ToWin32(LineColorDefault(nIndex))
        End Get
    End Property
    Private Property INSPlottable_LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColor
        Get
            ' Converts between the interface's Win32 integers and the Color-typed LineColor, so
            ' overrides of LineColor apply here too.
            INSPlottable_LineColor = Drawing.ColorTranslator.ToWin32(LineColor(nIndex))
        End Get
        Set(ByVal nValue As Integer)
            LineColor(nIndex) = Drawing.ColorTranslator.FromWin32(nValue)
        End Set
    End Property

    Public Overridable Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer Implements INSPlottable.ParameterDisplayEnum
        Dim sNativeInfo As String = String.Empty
        Try
            ' Interface entry point that forwards to the overridable ParameterDisplayEnum.
            ParameterDisplayEnum1 = ParameterDisplayEnum(nIndex, anValues, asNames)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    'Function to turn this indicator into a cloud
    Public Overridable Sub MakeCloud() Implements INSPlottable.MakeCloud
        Dim sNativeInfo As String = String.Empty
        Try
            ' Sets only the flag that Cloud reads. Compare ignores it, so a cloud and a plain
            ' plottable with equal settings compare as equal.
            mbCloud = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'Function to turn this indicator into a heatmap
    Public Overridable Sub MakeHeatmap() Implements INSPlottable.MakeHeatmap
        Dim sNativeInfo As String = String.Empty
        Try
            ' Turns on heatmap mode with defaults: parameter 0 swept from 6 to 50 in steps of 2,
            ' and a red, yellow, green gradient. Calling it again resets any customized sweep and
            ' colors to these values. It does not consult SupportsHeatmap.
            mbHeatMap = True

            ' Default-Background-Colors (from Bearish to Bullish)
            mnHeatmapParameterIndex = 0
            mfHeatmapParameterMinimum = 6
            mfHeatmapParameterMaximum = 50
            mfHeatmapParameterIncrement = 2
            moHeatmapLowColor = Color.Red
            moHeatmapMiddleColor = Color.Yellow
            moHeatmapHighColor = Color.Green
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'Function to turn this indicator into MarketVision
    Public Overridable Sub MakeMarketVision()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Turns on MarketVision mode with automatic binning over 0 to 100 in 5 bins and custom
            ' breaks "20, 50, 80". It writes the shared gradient fields with white as the middle
            ' color, so calling it after MakeHeatmap replaces the heatmap's yellow. The heatmap
            ' sweep fields are left untouched.
            mbMarketVision = True

            ' Default-Background-Colors (from Bearish to Bullish)
            mnMTVisionBinMethod = enuMTVisionBinMethod.enuAuto
            mfMTVBinMin = 0
            mfMTVBinMax = 100
            mnMTVBinNumbers = 5
            msMTVBinCustom = "20, 50, 80"
            moHeatmapLowColor = Color.Red
            moHeatmapMiddleColor = Color.White
            moHeatmapHighColor = Color.Green
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    '<- ADVANCED-FUNCTIONALITY CLASSIFIER -----------------------------------------------------
#Region "CPlotableSettings"
    ''' <summary>
    ''' Read-only view of a CPlottableBase's line and parameter settings through
    ''' INSPlottableSettings. As a nested class, it can read the outer class's protected arrays
    ''' directly. Those arrays are returned by reference, so a consumer sees later changes.
    ''' LineColor returns the raw Win32 integer, while LineStyle, LineWidth and the parameter
    ''' getters go through the outer class's overridable properties.
    ''' </summary>
    Public Class CPlottableSettings
        Implements INSPlottableSettings
        ''' <summary>
        ''' The plottable whose settings are read; every member below dereferences it.
        ''' </summary>
        Private moPlottable As CPlottableBase


        Public ReadOnly Property ArrLineColor() As Integer() Implements INSPlottableSettings.ArrLineColor
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ArrLineColor = moPlottable.manLineColor
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ArrLineStyle() As enuLineStyle() Implements INSPlottableSettings.ArrLineStyle
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ArrLineStyle = moPlottable.manLineStyle
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ArrLineWidth() As Short() Implements INSPlottableSettings.ArrLineWidth
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ArrLineWidth = moPlottable.manLineWidth
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ArrParameterType() As enuParamType() Implements INSPlottableSettings.ArrParameterType
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ' Returns the live type array, which is Nothing until parameters are
                    ' initialized. This differs from ParameterType, which falls back to Float.
                    ArrParameterType = moPlottable.manParamType
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ArrParameterValue() As Single() Implements INSPlottableSettings.ArrParameterValue
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ArrParameterValue = moPlottable.mafParamValue
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get

        End Property
        Public ReadOnly Property ArrParameterValueString() As String() Implements INSPlottableSettings.ArrParameterValueString
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ' Working string values in slot order, which follows manParamIndexString
                    ' rather than overall parameter indexes.
                    ArrParameterValueString = moPlottable.masParamValueString
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get

        End Property
        Public ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottableSettings.LineColor
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ' Returns the raw stored Win32 integer without a Color conversion, which fits
                    ' the interface's Integer type.
                    LineColor = moPlottable.manLineColor(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottableSettings.LineStyle
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ' Goes through the outer LineStyle property, so a subclass override is
                    ' honored, unlike the raw color above.
                    LineStyle = moPlottable.LineStyle(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottableSettings.LineWidth
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    LineWidth = moPlottable.LineWidth(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottableSettings.ParameterType
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ParameterType = moPlottable.ParameterType(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Has no Implements clause, so only callers holding a CPlottableSettings reference reach
        ''' it.
        ''' </summary>
        Public ReadOnly Property ParameterValue(ByVal nIndex As Integer) As Single
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ParameterValue = moPlottable.ParameterValue(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property
        Public ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottableSettings.ParameterValueString
            Get
                Dim sNativeInfo As String = String.Empty
                Try
                    ParameterValueString = moPlottable.ParameterValueString(nIndex)
                Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                End Try
            End Get
        End Property

    End Class
#End Region

End Class
