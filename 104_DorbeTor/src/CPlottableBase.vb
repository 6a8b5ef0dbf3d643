' Defines an abstract base for chart plottables that implements the VT6 plottable interface. Each
' instance keeps per-line display settings, parameter tables with their display and optimization
' ranges, heatmap and MarketVision settings, and an optional symbol and timeframe of its own.
' Derived classes fill these tables through the Initialize methods. InitializeParameters should
' come before InitializeParameterDisplaySettings and InitializeOptimization, because those size or
' index their arrays by the parameter count it sets, and the private set flags decide whether a
' later call rebuilds the ranges or only extends them. Many arrays are stored and returned by
' reference, so callers, this object and the nested CPlottableSettings view all work on the same
' live data. Compare orders plottables by their whole configuration, AdjustDP switches the chart's
' data series to the plottable's own symbol and holds a data reference, and Dispose releases that
' reference.
Imports VT6

''' <summary>
''' Both IComparable and IComparer route to the one Compare function, so a list of plottables can be
''' sorted directly or with an instance used as the comparer, and both give the same order.
''' </summary>
Public MustInherit Class CPlottableBase
    Implements VT6.INSPlottable, IComparable, IComparer, IDisposable

    ''' <summary>
    ''' When set, LibraryID, Proprietary and MenuCategory read from this library instead of the
    ''' plottable's own fields.
    ''' </summary>
    Private moLibrary As CLibraryBase
    ''' <summary>
    ''' Reported by LibraryID only while no library is attached. InitializeDescription overloads
    ''' without an id store 0 here.
    ''' </summary>
    Protected mnLibraryId As Integer
    Protected mbProprietary As Boolean
    ''' <summary>
    ''' Heatmap, MarketVision and cloud flags are only switched on by MakeHeatmap, MakeMarketVision
    ''' and MakeCloud in this class. Nothing here switches them off again.
    ''' </summary>
    Protected mbHeatMap As Boolean
    Protected mbMarketVision As Boolean
    Protected mbCloud As Boolean
    ''' <summary>
    ''' Starts False in the constructor and is changed only through the Hidden property.
    ''' </summary>
    Protected mbHidden As Boolean

    Protected msName As String
    Protected msShortName As String
    Protected msAbbreviation As String
    Protected msSummary As String
    Protected msDescription As String
    ''' <summary>
    ''' Starts as an empty string, so MenuCategory returns "" rather than Nothing until
    ''' InitializeMenuCategory runs or a library is attached.
    ''' </summary>
    Protected msMenuCategory As String = ""
    Protected mbEnabled As Boolean

    Private mbDescriptionSet As Boolean
    ''' <summary>
    ''' Protected so derived classes can turn it on. The constructor starts it False, and
    ''' SignalsBased reports it.
    ''' </summary>
    Protected mbSignalsBased As Boolean

    ''' <summary>
    ''' Captions are shown unless DisplayCaption is set False.
    ''' </summary>
    Protected mbDisplayCaption As Boolean = True

    ''' <summary>
    ''' Held only as a reference for the Parent property. This class does not read it.
    ''' </summary>
    Protected moParent As CSystemPlotBase
    ''' <summary>
    ''' Value exchanged with the crosshair through the interface property. Starts at 0.
    ''' </summary>
    Protected mfCrosshairValue As Single = 0  '#7029
    'Plot Display Settings
    Protected mnNumLines As Integer
    ''' <summary>
    ''' Line names by line index. This may be Nothing, in which case LineName makes names up, and it
    ''' may be longer than mnNumLines after SetLineName.
    ''' </summary>
    Protected masLineName() As String
    ''' <summary>
    ''' Three parallel sets of line settings, all indexed 0 to mnNumLines - 1: defaults, current
    ''' values and "changed" values. Colours in all three are Win32 colour integers made by
    ''' ColorTranslator.ToWin32.
    ''' </summary>
    Protected manLineColorDefault() As Integer
    Protected manLineStyleDefault() As enuLineStyle
    Protected manLineWidthDefault() As Short
    ''' <summary>
    ''' Current line colours, styles and widths. LineColor, LineStyle, LineWidth and the Arr*
    ''' properties read and write these.
    ''' </summary>
    Protected manLineColor() As Integer
    Protected manLineStyle() As enuLineStyle
    Protected manLineWidth() As Short
    ''' <summary>
    ''' A second, independent copy of the line settings. It starts equal to the defaults and is read
    ''' and written only through the *Changed properties, so editing it leaves the current settings
    ''' alone.
    ''' </summary>
    Protected manLineColorChanged() As Integer
    Protected manLineWidthChanged() As Short
    Protected manLineStyleChanged() As enuLineStyle
    Protected moDescriptiveImage As System.Drawing.Image

    Private mbDisplaySettingsSet As Boolean
    'Parameter Display Settings
    Protected mafMinDisplayValue() As Single
    Protected mafMaxDisplayValue() As Single
    ''' <summary>
    ''' Enum tables per parameter id. manEnumCount(i) entries of manEnumValues(i) pair with the same
    ''' positions in masEnumNames(i), and ParameterValueEnum maps between them.
    ''' </summary>
    Protected manEnumCount() As Integer
    Protected manEnumValues()() As Integer
    Protected masEnumNames()() As String
    ''' <summary>
    ''' When True, InitializeParameters keeps the existing display ranges and only extends them, and
    ''' InitializeOptimization stops sharing the optimization arrays as display arrays.
    ''' </summary>
    Private mbParamDisplaySet As Boolean
    'Parameters
    Protected mnNumParameters As Integer
    Protected masParamName() As String
    Protected manParamType() As enuParamType
    Protected mabParamUsesUnit() As Boolean
    Protected mafParamValue() As Single
    ''' <summary>
    ''' Until this is True, ParameterType reports Float for every index and WarmupPeriod throws.
    ''' </summary>
    Private mbParamSet As Boolean
    'Parameters Strings
    Protected mnNumParametersString As Integer
    Protected manParamIndexString() As Integer
    Protected masParamValueString() As String
    Protected masParamFixValueString() As String
    Private mbParamStringSet As Boolean
    'Parameters Optimization
    Protected mafParamMinValue() As Single
    Protected mafParamMaxValue() As Single
    Protected mafParamIncValue() As Single
    Protected mafParamFixValue() As Single
    Protected mafParamOptimize() As Single
    Protected mabParamOptimized() As Boolean
    ''' <summary>
    ''' When True, InitializeParameters and the full InitializeParameterDisplaySettings keep the
    ''' existing optimization ranges instead of rebuilding them from defaults.
    ''' </summary>
    Private mbParamOptimizationSet As Boolean
    'Heatmap
    Protected mnHeatmapParameterIndex As Integer
    Protected mfHeatmapParameterMinimum As Single
    Protected mfHeatmapParameterMaximum As Single
    Protected mfHeatmapParameterIncrement As Single
    ''' <summary>
    ''' These three colours are shared by heatmap and MarketVision. MakeHeatmap and MakeMarketVision
    ''' each overwrite all three.
    ''' </summary>
    Protected moHeatmapLowColor As System.Drawing.Color
    Protected moHeatmapMiddleColor As System.Drawing.Color
    Protected moHeatmapHighColor As System.Drawing.Color
    'MarketVision
    Protected mnMTVisionBinMethod As enuMTVisionBinMethod
    Protected mfMTVBinMin As Single
    Protected mfMTVBinMax As Single
    Protected mnMTVBinNumbers As Integer
    Protected msMTVBinCustom As String

    'Given property
    <System.Runtime.InteropServices.Guid("6F7641AC-FD0A-41CD-B547-D9B6896C2565")> _
    Public Enum GivenProperty As Integer
        None = 0
        Color = 1
        ColorWidth = 2
        All = 3
    End Enum

    'Persisted
    Protected mnPlotType As enuPlotType = enuPlotType.enuPlotTypeNone '#3920-1

    'Invariant
    Protected msSymbol As String = ""
    ''' <summary>
    ''' AdjustDP overwrites country, exchange and symbol type with what the data lookup reports. An
    ''' empty msSymbol means the chart's own series is used.
    ''' </summary>
    Protected msCountry As String = ""
    Protected msExchange As String = ""
    Protected mnSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeInvalid
    ''' <summary>
    ''' Timeframe set through SetTimeframe. Compare orders by it, and AdjustDP does not read it.
    ''' </summary>
    Protected mnTimeframe As Integer = 0
    ''' <summary>
    ''' Stored and returned as given. This class does not read it otherwise.
    ''' </summary>
    Protected msFixedTimeframe As String = String.Empty
    Protected mnTimeframeMethod As enuHigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign

    'Not persistent
    Protected mbSymbolResolved As Boolean 'True If the symbol and datareference are resolved
    ''' <summary>
    ''' Taken from goIDataServer.GetDataReference during symbol resolution in AdjustDP. It is
    ''' released by Dispose, or before AdjustDP takes a replacement.
    ''' </summary>
    Protected moDataReference As IOTRTData
    ''' <summary>
    ''' One entry per line, resized together with the other line arrays in
    ''' InitializeDisplaySettings.
    ''' </summary>
    Protected manPlotProperty() As GivenProperty

    '#7772  Moved these from CIndicator
    Private moStrategyBlock As CStrategyBlockBase = Nothing
    Private msStrategyName As String

    ''' <summary>
    ''' Plain flag behind RightClickGraph. Starts False.
    ''' </summary>
    Private mbRightClickGraph As Boolean

    ''' <summary>
    ''' Every line starts at width 1 with no given property.
    ''' </summary>
    Public Sub New()
        ' Runs before any derived constructor body. NumLines is Overridable and is called here, so
        ' a derived override decides these sizes. With the base property mnNumLines is still 0, so
        ' each ReDim(-1) makes an empty array and the loop does not run.
        mbSignalsBased = False
        mbHidden = False
        ReDim manLineColor(NumLines - 1)
        ReDim manLineWidth(NumLines - 1)
        ReDim manLineStyle(NumLines - 1)
        ReDim manPlotProperty(NumLines - 1)
        Dim nIndex As Integer
        For nIndex = 0 To NumLines - 1
            ' The default colour is read back as a Color and converted again to a Win32 integer,
            ' so the stored value is in the same form InitializeDisplaySettings writes.
            manLineColor(nIndex) = System.Drawing.ColorTranslator.ToWin32(LineColorDefault(nIndex))
            manLineStyle(nIndex) = LineStyleDefault(nIndex)
            manLineWidth(nIndex) = 1
            manPlotProperty(nIndex) = GivenProperty.None
        Next
    End Sub

    ''' <summary>
    ''' Groups one line's name, integer colour, width and style in a single value.
    ''' </summary>
    Public Structure TypeFulcrumPlotInfo
        Public sName As String
        Public nColor As Integer
        Public nWidth As Short
        Public nStyle As enuLineStyle
    End Structure

    ''' <summary>
    ''' Sets the line count to 0 and leaves every line array empty.
    ''' </summary>
    Public Overridable Sub ResetLines()
        ' ReDim with upper bound -1 gives zero-length arrays rather than Nothing. masLineName is
        ' therefore no longer Nothing afterwards, and LineName will not fall back to made-up
        ' names.
        mnNumLines = 0
        ReDim masLineName(-1)
        ReDim manLineColorDefault(-1)
        ReDim manLineStyleDefault(-1)
        ReDim manLineWidthDefault(-1)
        ReDim manLineColor(-1)
        ReDim manLineStyle(-1)
        ReDim manLineWidth(-1)
        ReDim manLineColorChanged(-1)
        ReDim manLineWidthChanged(-1)
        ReDim manLineStyleChanged(-1)
    End Sub

    ''' <summary>
    ''' Empties every parameter table and clears all the set flags. The next Initialize calls then
    ''' rebuild display and optimization defaults from scratch instead of extending old ones.
    ''' masEnumNames and manEnumCount become Nothing, not empty arrays.
    ''' </summary>
    Public Overridable Sub ResetParameters()
        ReDim mafMinDisplayValue(-1)
        ReDim mafMaxDisplayValue(-1)
        ' With the enum count table set to Nothing, ParameterDisplayEnum reports 0 tables until
        ' new display settings supply them.
        manEnumCount = Nothing
        ReDim manEnumValues(-1)
        masEnumNames = Nothing
        mbParamDisplaySet = False

        ' With mbParamSet cleared below, ParameterType reports Float for any index until
        ' InitializeParameters runs again.
        mnNumParameters = 0
        ReDim masParamName(-1)
        ReDim manParamType(-1)
        ReDim mabParamUsesUnit(-1)
        ReDim mafParamValue(-1)
        mbParamSet = False

        mnNumParametersString = 0
        ReDim manParamIndexString(-1)
        ReDim masParamValueString(-1)
        ReDim masParamFixValueString(-1)
        mbParamStringSet = False

        ReDim mafParamMinValue(-1)
        ReDim mafParamMaxValue(-1)
        ReDim mafParamIncValue(-1)
        ReDim mafParamFixValue(-1)
        ReDim mafParamOptimize(-1)
        ReDim mabParamOptimized(-1)
        mbParamOptimizationSet = False
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Releases the data reference taken in AdjustDP. It also clears the resolved state so a
        ' later AdjustDP resolves again. A second call does nothing because the reference is then
        ' Nothing.
        If moDataReference IsNot Nothing Then
            goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
            moDataReference = Nothing
            mbSymbolResolved = False
        End If
    End Sub

    ''' <summary>
    ''' Result signs follow the usual comparer rule, but many steps return a raw difference of enum
    ''' or integer values, so the magnitude can exceed 1. Callers should test only the sign.
    ''' </summary>
    Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim nResult As Integer

        ' Both arguments must be CPlottableBase, or ArgumentException is thrown.
        If TypeOf x Is CPlottableBase = False Or TypeOf y Is CPlottableBase = False Then
            Throw New ArgumentException("Invalid object type (!=CPlottableBase).", x.ToString & "; " & y.ToString)
        End If

        ' Assigning Object straight to CPlottableBase relies on implicit conversion. The type
        ' check above makes sure the conversion succeeds.
        Dim oPlottable1 As CPlottableBase = x
        Dim oPlottable2 As CPlottableBase = y

        ' Sort order: plot type, then name, parameter count, line count, each parameter value,
        ' then heatmap and MarketVision flags, symbol and timeframe, and last the heatmap or bin
        ' settings and colours, or the line colours, styles and widths. Two plottables that agree
        ' on every step compare equal (0).
        If oPlottable1.PlotType <> oPlottable2.PlotType Then
            ' Example: plot types with enum values 3 and 1 give 2, which sorts the first plottable
            ' after the second.
            nResult = oPlottable1.PlotType - oPlottable2.PlotType
            Return nResult
        End If

        ' String.Compare here is case-sensitive and uses the current culture, unlike the ordinal
        ' compare used for the custom bin labels.
        If String.Compare(oPlottable1.Name, oPlottable2.Name) <> 0 Then
            nResult = String.Compare(oPlottable1.Name, oPlottable2.Name)
            Return nResult
        End If

        ' Equal parameter and line counts are checked first, so the loops below can index both
        ' plottables up to oPlottable1's counts without going past oPlottable2's tables.
        If oPlottable1.NumParameters <> oPlottable2.NumParameters Then
            nResult = oPlottable1.NumParameters - oPlottable2.NumParameters
            Return nResult
        End If

        If oPlottable1.NumLines <> oPlottable2.NumLines Then
            nResult = oPlottable1.NumLines - oPlottable2.NumLines
            Return nResult
        End If

        Dim nIndex As Integer
        For nIndex = 0 To oPlottable1.NumParameters - 1
            ' ParameterType reports Float for a plottable whose parameters are not set, so such
            ' plottables compare their types as Float.
            If oPlottable1.ParameterType(nIndex) <> oPlottable2.ParameterType(nIndex) Then
                nResult = oPlottable1.ParameterType(nIndex) - oPlottable2.ParameterType(nIndex)
                Return nResult
            Else
                Select Case oPlottable1.ParameterType(nIndex)
                    Case enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypePeriod
                        'Method added for User-> preference heatmap  #4306
                        If oPlottable1.Heatmap = True AndAlso nIndex = oPlottable1.HeatmapParameterIndex Then
                            Continue For
                        End If
                        If oPlottable1.ParameterValue(nIndex) > oPlottable2.ParameterValue(nIndex) Then
                            nResult = 1
                            Return nResult
                        ElseIf oPlottable1.ParameterValue(nIndex) < oPlottable2.ParameterValue(nIndex) Then
                            nResult = -1
                            Return nResult
                        End If
                    ' Enum, plot and boolean parameters are compared by the numeric value stored
                    ' in ParameterValue.
                    Case enuParamType.enuParamTypeEnum, enuParamType.enuParamTypePlot, enuParamType.enuParamTypeBoolean
                        If oPlottable1.ParameterValue(nIndex) > oPlottable2.ParameterValue(nIndex) Then
                            nResult = 1
                            Return nResult
                        ElseIf oPlottable1.ParameterValue(nIndex) < oPlottable2.ParameterValue(nIndex) Then
                            nResult = -1
                            Return nResult
                        End If
                    Case enuParamType.enuParamTypeString
                        ' String parameters are looked up through the string index table, not by
                        ' position in mafParamValue.
                        If String.Compare(oPlottable1.ParameterValueString(nIndex), oPlottable2.ParameterValueString(nIndex)) <> 0 Then
                            nResult = String.Compare(oPlottable1.ParameterValueString(nIndex), oPlottable2.ParameterValueString(nIndex))
                            Return nResult
                        End If
                End Select
            End If
        Next nIndex

        ' Boolean.CompareTo puts False before True, so a non-heatmap plottable sorts before a
        ' heatmap one with otherwise equal settings.
        If oPlottable1.Heatmap <> oPlottable2.Heatmap Then
            nResult = oPlottable1.Heatmap.CompareTo(oPlottable2.Heatmap)
            Return nResult
        ElseIf oPlottable1.MarketVision <> oPlottable2.MarketVision Then
            nResult = oPlottable1.MarketVision.CompareTo(oPlottable2.MarketVision)
            Return nResult
        ElseIf String.Compare(oPlottable1.Symbol, oPlottable2.Symbol) <> 0 Then
            nResult = String.Compare(oPlottable1.Symbol, oPlottable2.Symbol)
            Return nResult
        ElseIf oPlottable1.Timeframe <> oPlottable2.Timeframe Then
            ' Int32.CompareTo returns -1, 0 or 1 rather than a difference.
            nResult = oPlottable1.Timeframe.CompareTo(oPlottable2.Timeframe)
            Return nResult
        ElseIf oPlottable1.TimeframeMethod <> oPlottable2.TimeframeMethod Then
            nResult = oPlottable1.TimeframeMethod - oPlottable2.TimeframeMethod
            Return nResult

        ElseIf oPlottable1.Heatmap = True OrElse oPlottable1.MarketVision = True Then

            If oPlottable1.Heatmap = True Then
                ' Heatmap settings are compared in the order index, minimum, maximum, increment.
                ' The first difference decides.
                If oPlottable1.HeatmapParameterIndex > oPlottable2.HeatmapParameterIndex Then
                    nResult = 1
                    Return nResult
                ElseIf oPlottable1.HeatmapParameterIndex < oPlottable2.HeatmapParameterIndex Then
                    nResult = -1
                    Return nResult
                End If
                If oPlottable1.HeatmapParameterMinimum > oPlottable2.HeatmapParameterMinimum Then
                    nResult = 1
                    Return nResult
                ElseIf oPlottable1.HeatmapParameterMinimum < oPlottable2.HeatmapParameterMinimum Then
                    nResult = -1
                    Return nResult
                End If
                If oPlottable1.HeatmapParameterMaximum > oPlottable2.HeatmapParameterMaximum Then
                    nResult = 1
                    Return nResult
                ElseIf oPlottable1.HeatmapParameterMaximum < oPlottable2.HeatmapParameterMaximum Then
                    nResult = -1
                    Return nResult
                End If
                If oPlottable1.HeatmapParameterIncrement > oPlottable2.HeatmapParameterIncrement Then
                    nResult = 1
                    Return nResult
                ElseIf oPlottable1.HeatmapParameterIncrement < oPlottable2.HeatmapParameterIncrement Then
                    nResult = -1
                    Return nResult
                End If
            ElseIf oPlottable1.MarketVision = True Then
                ' MarketVision settings are compared in the order bin method, minimum, maximum,
                ' bin count, custom labels.
                If oPlottable1.MTVBinMethod <> oPlottable2.MTVBinMethod Then
                    nResult = oPlottable1.MTVBinMethod - oPlottable2.MTVBinMethod
                    Return nResult
                End If
                If oPlottable1.MTVBinMinimum <> oPlottable2.MTVBinMinimum Then
                    nResult = oPlottable1.MTVBinMinimum.CompareTo(oPlottable2.MTVBinMinimum)
                    Return nResult
                End If
                If oPlottable1.MTVBinMaximum <> oPlottable2.MTVBinMaximum Then
                    nResult = oPlottable1.MTVBinMaximum.CompareTo(oPlottable2.MTVBinMaximum)
                    Return nResult
                End If
                If oPlottable1.MTVBinNumbers <> oPlottable2.MTVBinNumbers Then
                    nResult = oPlottable1.MTVBinNumbers.CompareTo(oPlottable2.MTVBinNumbers)
                    Return nResult
                End If
                ' The VB <> operator treats Nothing and "" as equal, so that pair falls through.
                ' Any other difference is ordered by ordinal character codes.
                If oPlottable1.msMTVBinCustom <> oPlottable2.msMTVBinCustom Then
                    nResult = String.CompareOrdinal(oPlottable1.msMTVBinCustom, oPlottable2.msMTVBinCustom)
                    Return nResult
                End If
            End If

            ' These colour fields are compared for MarketVision plots too, because
            ' MakeMarketVision fills the same three heatmap colour fields.
            If oPlottable1.HeatmapLowColor.ToArgb() <> oPlottable2.HeatmapLowColor.ToArgb() Then
                ' ToArgb is a signed integer, so opaque colours are negative. Example: Red is
                ' -65536 and Green is -16744448, so a plottable whose low colour is red sorts
                ' after one whose low colour is green.
                If oPlottable1.HeatmapLowColor.ToArgb() > oPlottable2.HeatmapLowColor.ToArgb() Then
                    nResult = 1
                    Return nResult
                Else
                    nResult = -1
                    Return nResult
                End If
            End If
            If oPlottable1.HeatmapMiddleColor.ToArgb() <> oPlottable2.HeatmapMiddleColor.ToArgb() Then
                If oPlottable1.HeatmapMiddleColor.ToArgb() > oPlottable2.HeatmapMiddleColor.ToArgb() Then
                    nResult = 1
                    Return nResult
                Else
                    nResult = -1
                    Return nResult
                End If
            End If
            If oPlottable1.HeatmapHighColor.ToArgb() <> oPlottable2.HeatmapHighColor.ToArgb() Then
                If oPlottable1.HeatmapHighColor.ToArgb() > oPlottable2.HeatmapHighColor.ToArgb() Then
                    nResult = 1
                    Return nResult
                Else
                    nResult = -1
                    Return nResult
                End If
            End If
        Else

            ' Only plain plots reach this step. For them, line colours are ordered by their ARGB
            ' value, then styles and widths by their enum or numeric difference.
            For nIndex = 0 To oPlottable1.NumLines - 1
                ' LineColor rebuilds each colour from its Win32 value with full alpha, so this
                ' comparison effectively orders by the stored RGB value.
                If oPlottable1.LineColor(nIndex).ToArgb() <> oPlottable2.LineColor(nIndex).ToArgb() Then
                    If oPlottable1.LineColor(nIndex).ToArgb() > oPlottable2.LineColor(nIndex).ToArgb() Then
                        nResult = 1
                        Return nResult
                    Else
                        nResult = -1
                        Return nResult
                    End If
                End If
                If oPlottable1.LineStyle(nIndex) <> oPlottable2.LineStyle(nIndex) Then
                    nResult = oPlottable1.LineStyle(nIndex) - oPlottable2.LineStyle(nIndex)
                    Return nResult
                End If
                If oPlottable1.LineWidth(nIndex) <> oPlottable2.LineWidth(nIndex) Then
                    nResult = oPlottable1.LineWidth(nIndex) - oPlottable2.LineWidth(nIndex)
                    Return nResult
                End If
            Next
        End If
        ' Every step matched, so the two plottables are treated as identical settings.
        Return 0
    End Function

    ''' <summary>
    ''' obj must also be a CPlottableBase, or Compare throws ArgumentException.
    ''' </summary>
    Public Overridable Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Compare(Me, obj)
    End Function

    ''' <summary>
    ''' Clears the summary and marks the description as set.
    ''' </summary>
    Public Overridable Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        ' Name, short name and description are replaced on every call, and the summary is cleared.
        ' The abbreviation is left as it was.
        mnLibraryId = nLibraryId
        msName = sName
        msShortName = sShortName
        msDescription = sDescription
        msSummary = ""
        mbDescriptionSet = True
    End Sub

    ''' <summary>
    ''' Library id 0 means the id is taken from an attached Library, or stays 0.
    ''' </summary>
    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        ' Passing 0 means LibraryID reports 0 unless a library is attached.
        InitializeDescription(0, sName, sShortName, sDescription)
    End Sub
    ''' <summary>
    ''' The abbreviation is set after the shared overload because that overload leaves
    ''' msAbbreviation untouched. The other overloads keep any earlier abbreviation.
    ''' </summary>
    Public Overridable Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sAbbreviation As String)
        InitializeDescription(0, sName, sShortName, sDescription)
        msAbbreviation = sAbbreviation
    End Sub

    ''' <summary>
    ''' Has no visible effect through MenuCategory while a library is attached.
    ''' </summary>
    Public Overridable Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        msMenuCategory = sMenuCategory
    End Sub

    ''' <summary>
    ''' Default-value arrays that are not Nothing must hold at least nNumLines entries. Current and
    ''' changed colours, styles and widths are reset to the defaults, so earlier user settings are
    ''' overwritten.
    ''' </summary>
    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short, ByVal oDescriptiveImage As System.Drawing.Image)
        mnNumLines = nNumLines
        ' Kept by reference. When it is Nothing, LineName makes up names.
        masLineName = asLineName
        ' All line arrays are reallocated without Preserve, so earlier current, changed and
        ' default settings are lost, along with every line's given property.
        ReDim manLineColorDefault(nNumLines - 1)
        ReDim manLineStyleDefault(nNumLines - 1)
        ReDim manLineWidthDefault(nNumLines - 1)
        ReDim manLineColor(nNumLines - 1)
        ReDim manLineStyle(nNumLines - 1)
        ReDim manLineWidth(nNumLines - 1)
        ' manPlotProperty is sized here too, so LineProperty can index every line.
        ReDim manPlotProperty(nNumLines - 1)
        ReDim manLineColorChanged(nNumLines - 1)
        ReDim manLineWidthChanged(nNumLines - 1)
        ReDim manLineStyleChanged(nNumLines - 1)

        For nIndex As Integer = 0 To mnNumLines - 1
            If anLineStyleDefault IsNot Nothing Then
                manLineStyleDefault(nIndex) = anLineStyleDefault(nIndex)
            Else
                manLineStyleDefault(nIndex) = enuLineStyle.enuLineStyleFirst
            End If

            If anLineWidthDefault IsNot Nothing Then
                manLineWidthDefault(nIndex) = anLineWidthDefault(nIndex)
            Else
                manLineWidthDefault(nIndex) = 1
            End If

            If anLineColorDefault IsNot Nothing Then
                ' Colours are stored as Win32 colour values, so any alpha in the given colour is
                ' not kept.
                manLineColorDefault(nIndex) = System.Drawing.ColorTranslator.ToWin32(anLineColorDefault(nIndex))
            Else
                Select Case nIndex Mod 4
                    Case 0
                        manLineColorDefault(nIndex) = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Red)
                    Case 1
                        manLineColorDefault(nIndex) = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Green)
                    Case 2
                        manLineColorDefault(nIndex) = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Blue)
                    Case 3
                        manLineColorDefault(nIndex) = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Purple)
                End Select
            End If

            ' The current and changed sets both start as copies of the defaults, so a later edit
            ' to one set does not show in the other.
            manLineColor(nIndex) = manLineColorDefault(nIndex)
            manLineStyle(nIndex) = manLineStyleDefault(nIndex)
            manLineWidth(nIndex) = manLineWidthDefault(nIndex)
            manPlotProperty(nIndex) = GivenProperty.None
            'for the Line changed Color properties
            manLineColorChanged(nIndex) = manLineColorDefault(nIndex)
            manLineStyleChanged(nIndex) = manLineStyleDefault(nIndex)
            manLineWidthChanged(nIndex) = manLineWidthDefault(nIndex)

        Next nIndex

        ' The image is replaced even when Nothing is passed. Every shorter overload passes
        ' Nothing, so calling one of them clears an image set earlier.
        moDescriptiveImage = oDescriptiveImage
        mbDisplaySettingsSet = True
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short)
        ' The shorter overloads pass Nothing for whatever they omit, which gives the fallback
        ' styles, width 1 and the four-colour cycle.
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color)
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String)
        InitializeDisplaySettings(nNumLines, asLineName, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer)
        InitializeDisplaySettings(nNumLines, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal anLineColorDefault() As System.Drawing.Color)
        InitializeDisplaySettings(nNumLines, Nothing, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean, ByVal anEnumCount() As Integer, ByVal anEnumValues()() As Integer, ByVal asEnumNames()() As String)
        ' These arrays are kept by reference, so changes the caller makes to them afterwards show
        ' up here.
        mafMinDisplayValue = afMinDisplayValue
        mafMaxDisplayValue = afMaxDisplayValue
        mabParamUsesUnit = abParamUsesUnit
        manEnumCount = anEnumCount
        manEnumValues = anEnumValues
        masEnumNames = asEnumNames
        ' Optimization ranges start as copies of the display ranges. Array.Copy makes separate
        ' arrays, so later edits to one side leave the other alone. The increment starts at 1 and
        ' the not-optimized state applies to non-string parameters. String entries stay 0 and
        ' False.
        If mbParamOptimizationSet = False Then 'MetaPlot and Aggregate family do not need this part
            ' These arrays are sized from mnNumParameters. If InitializeParameters has not run
            ' yet, that count is 0 and they come out empty.
            ReDim mafParamIncValue(mnNumParameters - 1)
            ReDim mabParamOptimized(mnNumParameters - 1)
            ReDim mafParamOptimize(mnNumParameters - 1)
            ' afMinDisplayValue and afMaxDisplayValue must not be Nothing on this path.
            ReDim mafParamMinValue(afMinDisplayValue.Length - 1)
            ReDim mafParamMaxValue(afMaxDisplayValue.Length - 1)
            Array.Copy(afMinDisplayValue, mafParamMinValue, afMinDisplayValue.Length)
            Array.Copy(afMaxDisplayValue, mafParamMaxValue, afMaxDisplayValue.Length)
            For nIndex As Integer = 0 To mnNumParameters - 1
                ' With no type table every parameter counts as numeric and gets the default
                ' increment.
                If manParamType Is Nothing OrElse manParamType(nIndex) <> enuParamType.enuParamTypeString Then
                    mafParamIncValue(nIndex) = 1.0000000000000000000000000000
                    mabParamOptimized(nIndex) = False
                End If
            Next
        End If
        ' From here on, InitializeParameters extends these display ranges instead of replacing
        ' them.
        mbParamDisplaySet = True
    End Sub

    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean)
        ' Passing Nothing replaces any enum tables given before, so ParameterDisplayEnum then
        ' reports 0. This overload keeps the given unit flags.
        InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single)
        ' Also clears the unit flags, so ParameterUsesUnit reports False for every parameter.
        InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Overridable Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, ByVal fMinDisplayValue As Single, ByVal fMaxDisplayValue As Single)
        ' Display arrays grow to fit nParamID and keep existing entries. The full overload then
        ' runs again with the grown arrays, which rebuilds the optimization defaults if
        ' optimization is not yet set.
        If nParamID >= mafMinDisplayValue.Length OrElse nParamID >= mafMaxDisplayValue.Length Then
            ReDim Preserve mafMinDisplayValue(nParamID)
            ReDim Preserve mafMaxDisplayValue(nParamID)
        End If

        mafMinDisplayValue(nParamID) = fMinDisplayValue
        mafMaxDisplayValue(nParamID) = fMaxDisplayValue
        ' The current unit flags and enum tables are passed back in, so updating one range keeps
        ' them.
        InitializeParameterDisplaySettings(mafMinDisplayValue, mafMaxDisplayValue, mabParamUsesUnit, manEnumCount, manEnumValues, masEnumNames)
    End Sub

    Public Overridable Sub InitializeParameters(ByVal nParamID As Integer, ByVal sParamName As String, ByVal nParamType As enuParamType, ByVal fParamFixValue As Single)
        ' A higher id grows the name, type and value arrays with their contents kept. The full
        ' overload then runs, which refills every current value from the fixed values.
        If nParamID >= mnNumParameters Then
            ' Example: with no parameters yet, nParamID 2 makes the count 3. Ids 0 and 1 keep
            ' default slots with a Nothing name, a type value of 0 and a fixed value of 0.
            mnNumParameters = nParamID + 1
            ReDim Preserve masParamName(mnNumParameters - 1)
            ReDim Preserve manParamType(mnNumParameters - 1)
            ReDim Preserve mafParamFixValue(mnNumParameters - 1)
            ReDim Preserve mafParamValue(mnNumParameters - 1)
        End If

        masParamName(nParamID) = sParamName
        manParamType(nParamID) = nParamType
        mafParamFixValue(nParamID) = fParamFixValue
        mafParamValue(nParamID) = fParamFixValue
        ' The arrays passed in are this object's own arrays, so the full overload keeps the same
        ' array objects and redoes the values and ranges for every id.
        InitializeParameters(mnNumParameters, masParamName, manParamType, mafParamFixValue)
    End Sub

    ''' <summary>
    ''' Arrays are stored by reference, not copied. mafParamFixValue and a non-Nothing anParamType
    ''' must hold at least nNumParameters entries. When anParamType is Nothing, every parameter is
    ''' treated as numeric.
    ''' </summary>
    Public Overridable Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As enuParamType, ByVal afParamFixValue() As Single)
        mnNumParameters = nNumParameters
        masParamName = asParamName
        manParamType = anParamType
        ' mafParamFixValue becomes the caller's array. Later SetParameterFixedValue calls
        ' therefore write into the caller's array too.
        mafParamFixValue = afParamFixValue
        ' Recreated without Preserve, so all current values go back to the fixed values. String
        ' parameters are left at 0.
        ReDim mafParamValue(nNumParameters - 1)
        For nIndex As Integer = 0 To mnNumParameters - 1
            If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                mafParamValue(nIndex) = mafParamFixValue(nIndex)
            End If
        Next
        ' These three arrays are filled by InitializeMinMaxIncArray through ByRef, one entry per
        ' parameter.
        Dim afMin() As Single = Nothing
        Dim afMax() As Single = Nothing
        Dim afInc() As Single = Nothing
        Dim nIndex2 As Integer
        ' This relies on mafParamFixValue being set just above, because the default ranges depend
        ' on each fixed value.
        InitializeMinMaxIncArray(anParamType, afMin, afMax, afInc)
        ' When display or optimization ranges are missing, they are filled from
        ' InitializeMinMaxIncArray. Ranges that already exist are kept, and only entries beyond
        ' their current length get defaults.
        If mbParamDisplaySet = False Or mbParamOptimizationSet = False Then
            ' No display ranges yet, so every numeric parameter gets its default range and string
            ' entries stay 0.
            If mbParamDisplaySet = False Then
                ReDim mafMinDisplayValue(mnNumParameters - 1)
                ReDim mafMaxDisplayValue(mnNumParameters - 1)
                For nIndex2 = 0 To mnNumParameters - 1
                    If anParamType Is Nothing OrElse anParamType(nIndex2) <> enuParamType.enuParamTypeString Then
                        mafMinDisplayValue(nIndex2) = afMin(nIndex2)
                        mafMaxDisplayValue(nIndex2) = afMax(nIndex2)
                    End If
                Next
            Else
                ' Display ranges were set earlier for a different count. Existing entries keep
                ' their values, and only the added tail gets default ranges.
                If mafMinDisplayValue.Length <> mnNumParameters Then
                    Dim nUbound As Integer = mafMinDisplayValue.Length
                    ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                    ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)

                    If nUbound < mnNumParameters Then
                        For nIndex2 = nUbound To mnNumParameters - 1
                            If anParamType Is Nothing OrElse anParamType(nIndex2) <> enuParamType.enuParamTypeString Then
                                mafMinDisplayValue(nIndex2) = afMin(nIndex2)
                                mafMaxDisplayValue(nIndex2) = afMax(nIndex2)
                            End If
                        Next nIndex2
                    End If
                End If
            End If

            ' No optimization settings yet, so every numeric parameter gets the default range and
            ' step and is marked not optimized. mafParamOptimize starts at all zeros.
            If mbParamOptimizationSet = False Then
                ReDim mafParamIncValue(mnNumParameters - 1)
                ReDim mabParamOptimized(mnNumParameters - 1)
                ReDim mafParamOptimize(mnNumParameters - 1)
                ReDim mafParamMinValue(mnNumParameters - 1)
                ReDim mafParamMaxValue(mnNumParameters - 1)
                For nIndex2 = 0 To mnNumParameters - 1
                    If anParamType Is Nothing OrElse anParamType(nIndex2) <> enuParamType.enuParamTypeString Then
                        mafParamIncValue(nIndex2) = afInc(nIndex2)
                        mabParamOptimized(nIndex2) = False
                        mafParamMinValue(nIndex2) = afMin(nIndex2)
                        mafParamMaxValue(nIndex2) = afMax(nIndex2)
                    End If
                Next
            End If
        ElseIf mbParamDisplaySet = True AndAlso mbParamOptimizationSet = True Then
            Dim nUbound As Integer
            If mafMinDisplayValue.Length <> mnNumParameters Then
                nUbound = mafMinDisplayValue.Length
                ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
                If nUbound < mnNumParameters Then
                    For nIndex2 = nUbound To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(nIndex2) <> enuParamType.enuParamTypeString Then
                            mafMinDisplayValue(nIndex2) = afMin(nIndex2)
                            mafMaxDisplayValue(nIndex2) = afMax(nIndex2)
                        End If
                    Next nIndex2
                End If
            End If

            ' The increment array's length decides whether all five optimization arrays are
            ' resized, so they are expected to share one length.
            If mafParamIncValue.Length <> mnNumParameters Then
                nUbound = mafParamIncValue.Length
                ReDim Preserve mafParamIncValue(mnNumParameters - 1)
                ReDim Preserve mabParamOptimized(mnNumParameters - 1)
                ReDim Preserve mafParamOptimize(mnNumParameters - 1)
                ReDim Preserve mafParamMinValue(mnNumParameters - 1)
                ReDim Preserve mafParamMaxValue(mnNumParameters - 1)
                If nUbound < mnNumParameters Then
                    For nIndex2 = nUbound To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(nIndex2) <> enuParamType.enuParamTypeString Then
                            mafParamIncValue(nIndex2) = afInc(nIndex2)
                            mabParamOptimized(nIndex2) = False
                            mafParamMinValue(nIndex2) = afMin(nIndex2)
                            mafParamMaxValue(nIndex2) = afMax(nIndex2)
                        End If
                    Next nIndex2
                End If
            End If
        End If

        ' ParameterType now reads manParamType, and WarmupPeriod may be called.
        mbParamSet = True
    End Sub

    ''' <summary>
    ''' Default ranges per numeric parameter, chosen by the size of its fixed value. Examples: 0.5
    ''' gives 0 to 1 step 0.25; 5 gives 1 to 50 step 10; 20 gives 1 to 100 step 25; 150 gives 1 to
    ''' 300 step CInt(300 / 4) = 75. String parameters keep 0 in all three arrays. mafParamFixValue
    ''' must already hold mnNumParameters entries.
    ''' </summary>
    Public Overridable Sub InitializeMinMaxIncArray(ByVal anParamType() As enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)
        ' The ByRef outputs are replaced with new arrays sized to the current parameter count,
        ' whatever the caller passed in.
        ReDim afMin(mnNumParameters - 1)
        ReDim afMax(mnNumParameters - 1)
        ReDim afInc(mnNumParameters - 1)
        Dim nIndex As Integer

        For nIndex = 0 To mnNumParameters - 1
            If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                ' The bands are checked in order, so a fixed value of exactly 1 falls into the 1
                ' to 50 band, and zero or negative values fall into the 0 to 1 band.
                If mafParamFixValue(nIndex) < 1! Then
                    afMin(nIndex) = 0!
                    afMax(nIndex) = 1!
                    afInc(nIndex) = 0.25
                ElseIf mafParamFixValue(nIndex) < 10! Then
                    afMin(nIndex) = 1!
                    afMax(nIndex) = 50!
                    afInc(nIndex) = 10
                ElseIf mafParamFixValue(nIndex) < 100! Then
                    afMin(nIndex) = 1!
                    afMax(nIndex) = 100!
                    afInc(nIndex) = 25
                Else
                    afMin(nIndex) = 1!
                    ' Only in this band does the range grow with the fixed value. Example: a fixed
                    ' value of 200 gives 1 to 400 with an increment of 100.
                    afMax(nIndex) = mafParamFixValue(nIndex) * 2
                    ' CInt rounds halves to even, so a maximum of 250 (fixed value 125) gives an
                    ' increment of 62, not 63.
                    afInc(nIndex) = CInt(afMax(nIndex) / 4)
                End If
            End If
        Next
    End Sub

    Public Overridable Sub InitializeParametersString(ByVal nNumParametersString As Integer, ByVal anParamIndexString() As Integer, ByVal asParamFixValueString() As String)
        ' This count bounds the lookup loops in ParameterValueString and
        ' ParameterFixedValueString.
        mnNumParametersString = nNumParametersString
        manParamIndexString = anParamIndexString
        ' Current string values get their own copy, so editing them through ParameterValueString
        ' leaves the fixed strings and the caller's array unchanged. The index and fixed arrays
        ' are kept by reference.
        masParamValueString = If(asParamFixValueString Is Nothing, Nothing, CType(asParamFixValueString.Clone(), String()))
        masParamFixValueString = asParamFixValueString
        mbParamStringSet = True
    End Sub

    Public Overridable Sub InitializeOptimization(ByVal nParamID As Integer, ByVal fParamMinValue As Single, ByVal fParamMaxValue As Single, ByVal fParamIncValue As Single, ByVal bParamOptimized As Boolean)
        ' Only ids below the parameter count are stored. The optimization arrays must already
        ' exist, normally made by InitializeParameters.
        If nParamID < mnNumParameters Then
            mafParamMinValue(nParamID) = fParamMinValue
            mafParamMaxValue(nParamID) = fParamMaxValue
            mafParamIncValue(nParamID) = fParamIncValue
            mabParamOptimized(nParamID) = bParamOptimized
        End If
        ' Re-applies all four arrays and marks optimization as set. This happens even when
        ' nParamID is out of range and nothing was stored.
        InitializeOptimization(mafParamMinValue, mafParamMaxValue, mafParamIncValue, mabParamOptimized)
    End Sub

    Public Overridable Sub InitializeOptimization(ByVal afParamMinValue() As Single, ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single, ByVal abParamOptimized() As Boolean)
        ' Kept by reference, so this plottable and the caller share these four arrays.
        mafParamMinValue = afParamMinValue
        mafParamMaxValue = afParamMaxValue
        mafParamIncValue = afParamIncValue
        mabParamOptimized = abParamOptimized
        If mbParamDisplaySet = False Then
            ' With no display settings yet, the display arrays become the same array objects as
            ' the optimization arrays. A later SetParameterMinValue or SetParameterMaxValue then
            ' changes the display range too.
            mafMinDisplayValue = afParamMinValue
            mafMaxDisplayValue = afParamMaxValue
        End If
        ' Every call clears the optimized values back to zero for all mnNumParameters entries.
        ReDim mafParamOptimize(mnNumParameters - 1)
        mbParamOptimizationSet = True
    End Sub

    ''' <summary>
    ''' Once a library is attached, its id takes priority over mnLibraryId.
    ''' </summary>
    Public Overridable ReadOnly Property LibraryID() As Integer Implements VT6.INSPlottable.LibraryID
        Get
            If moLibrary Is Nothing Then
                Return mnLibraryId
            Else
                Return moLibrary.LibraryID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Once a library is attached, its flag takes priority, so MakeProperietary has no visible
    ''' effect while Library is set.
    ''' </summary>
    Public Overridable ReadOnly Property Proprietary() As Boolean Implements VT6.INSPlottable.Proprietary
        Get
            If moLibrary Is Nothing Then
                Return mbProprietary
            Else
                Return moLibrary.Proprietary
            End If
        End Get
    End Property

    ''' <summary>
    ''' Turned on by MakeCloud. This class does not turn it off.
    ''' </summary>
    Public Overridable ReadOnly Property Cloud() As Boolean
        Get
            Return mbCloud
        End Get
    End Property

    Public Overridable ReadOnly Property Heatmap() As Boolean
        Get
            Return mbHeatMap
        End Get
    End Property

    Public Overridable ReadOnly Property MarketVision() As Boolean
        Get
            Return mbMarketVision
        End Get
    End Property

    ''' <summary>
    ''' Stored flag only. It has no other effect in this class.
    ''' </summary>
    Public Overridable Property Hidden() As Boolean
        Get
            Return mbHidden
        End Get
        Set(ByVal value As Boolean)
            mbHidden = value
        End Set
    End Property

    ''' <summary>
    ''' Once a library is attached, its menu category takes priority over msMenuCategory.
    ''' </summary>
    Public Overridable ReadOnly Property MenuCategory() As String Implements VT6.INSPlottable.MenuCategory
        Get
            If moLibrary Is Nothing Then
                Return msMenuCategory
            Else
                Return moLibrary.MenuCategory
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property Name() As String Implements VT6.INSPlottable.Name
        Get
            Return msName
        End Get
    End Property

    Public Overridable ReadOnly Property ShortName() As String Implements VT6.INSPlottable.ShortName
        Get
            Return msShortName
        End Get
    End Property

    ''' <summary>
    ''' Interface calls to Dispose go to the same Overridable Dispose, so a derived override runs on
    ''' both paths.
    ''' </summary>
    Public Sub INSPlottable_Dispose() Implements VT6.INSPlottable.Dispose
        Dispose()
    End Sub

    Public Overridable ReadOnly Property Abbreviation() As String
        Get
            Return msAbbreviation
        End Get
    End Property

    ''' <summary>
    ''' Appends the parameter list to the short name. Example: short name "MA" with parameters 14
    ''' and 2 gives "MA (14, 2)". As a heatmap on parameter 0 with range 6 to 50 it gives "MA (6 to
    ''' 50, 2)". An empty or Nothing short name, or no parameters, returns the short name unchanged.
    ''' </summary>
    Public Overridable ReadOnly Property ShortNameParam() As String Implements VT6.INSPlottable.ShortNameParam
        Get
            Dim sTemp As String = msShortName
            If sTemp IsNot Nothing AndAlso sTemp.Length > 0 AndAlso mnNumParameters > 0 Then
                sTemp = sTemp & " ("
                For nParamCounter As Integer = 0 To mnNumParameters - 1
                    If mbHeatMap AndAlso nParamCounter = mnHeatmapParameterIndex Then
                        ' CStr formats with the current culture. Example: 6.5 can show as "6,5"
                        ' where the comma is the decimal separator.
                        sTemp = sTemp & CStr(mfHeatmapParameterMinimum) & " to " & CStr(mfHeatmapParameterMaximum)
                    Else
                        sTemp = sTemp & GetParamValue(nParamCounter)
                    End If
                    If nParamCounter < mnNumParameters - 1 Then
                        sTemp = sTemp & ", "
                    End If
                Next nParamCounter
                sTemp = sTemp & ")"
            End If

            Return sTemp
        End Get
    End Property

    ''' <summary>
    ''' String parameters come from the compact string table and enum parameters from their names. A
    ''' value with no matching enum name gives Nothing, which concatenates as an empty string.
    ''' </summary>
    Private Function GetParamValue(ByVal nIndex As Integer) As String
        Select Case manParamType(nIndex)
            Case enuParamType.enuParamTypeString
                Return ParameterValueString(nIndex)
            Case enuParamType.enuParamTypeEnum
                Return ParameterValueEnum(nIndex)
            Case Else
                Return CStr(ParameterValue(nIndex))
        End Select
    End Function

    ''' <summary>
    ''' InitializeDescription clears it. Derived classes can fill the protected field.
    ''' </summary>
    Public Overridable ReadOnly Property Summary() As String
        Get
            Return msSummary
        End Get
    End Property

    Public Overridable ReadOnly Property Description() As String Implements VT6.INSPlottable.Description
        Get
            Return msDescription
        End Get
    End Property

    ''' <summary>
    ''' Stored flag only. This class does not check it.
    ''' </summary>
    Public Overridable Property Enabled() As Boolean Implements VT6.INSPlottable.Enabled
        Get
            Return mbEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbEnabled = Value
        End Set
    End Property

    Public Overridable Property Parent() As CSystemPlotBase
        Get
            Return moParent
        End Get
        Set(ByVal Value As CSystemPlotBase)
            moParent = Value
        End Set
    End Property

    Public Overridable Property CrosshairValue() As Single Implements VT6.INSPlottable.CrosshairValue
        Get
            Return mfCrosshairValue
        End Get
        Set(ByVal Value As Single)
            mfCrosshairValue = Value
        End Set
    End Property

    ''' <summary>
    ''' The old data reference stays held until the next AdjustDP frees it before taking a new one.
    ''' </summary>
    Public Overridable Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements VT6.INSPlottable.SetSymbol
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        ' The new symbol must be resolved again by the next AdjustDP.
        mbSymbolResolved = False
    End Sub

    ''' <summary>
    ''' Unlike SetSymbol, this does not reset symbol resolution.
    ''' </summary>
    Public Overridable Sub SetTimeframe(ByVal nTimeframe As Int32) Implements VT6.INSPlottable.SetTimeframe
        mnTimeframe = nTimeframe
    End Sub

    Public Overridable Sub SetFixedTimeframe(ByVal sFixedTimeframe As String)
        msFixedTimeframe = sFixedTimeframe
    End Sub

    Public Overridable Sub SetTimeframeMethod(ByVal nTimeframeMethod As enuHigherTimeframesMethod) Implements VT6.INSPlottable.SetTimeframeMethod
        mnTimeframeMethod = nTimeframeMethod
    End Sub

    Public Overridable ReadOnly Property Symbol() As String Implements VT6.INSPlottable.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public Overridable ReadOnly Property Country() As String Implements VT6.INSPlottable.Country
        Get
            Return msCountry
        End Get
    End Property

    Public Overridable ReadOnly Property Exchange() As String Implements VT6.INSPlottable.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public Overridable ReadOnly Property SymbolType() As enuSymbolType Implements VT6.INSPlottable.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public Overridable ReadOnly Property Timeframe() As Int32 Implements VT6.INSPlottable.Timeframe
        Get
            Return mnTimeframe
        End Get
    End Property

    Public Overridable ReadOnly Property FixedTimeframe() As String Implements VT6.INSPlottable.FixedTimeframe
        Get
            Return msFixedTimeframe
        End Get
    End Property

    Public Overridable ReadOnly Property TimeframeMethod() As enuHigherTimeframesMethod Implements VT6.INSPlottable.TimeframeMethod
        Get
            Return mnTimeframeMethod
        End Get
    End Property

    ''' <summary>
    ''' Picks the data series for this plottable's own symbol. With no symbol set, the chart's oDP
    ''' is used as is. Returns False if the symbol cannot be found, and oDP is left unchanged in
    ''' that case.
    ''' </summary>
    Public Overridable Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean
        Dim oReferenceDP As CNSDPBase = Nothing
        Dim bInvariableSymbol As Boolean = False

        ' msSymbol starts as "", and a Nothing value here would fail on Length, so a symbol set
        ' through SetSymbol should be a string.
        If msSymbol.Length = 0 Then
            Return True
        End If

        ' The first lookup uses the symbol alone to learn its country, exchange and type. Those
        ' are cached, and a data reference is taken that Dispose later releases.
        If mbSymbolResolved = False Then
            ' Blank country and exchange with an invalid symbol type ask for the series by symbol
            ' alone, using the chart's own periodicity and compression.
            oReferenceDP = oDP.GetDPEx(msSymbol, "", "", enuSymbolType.enuSymbolTypeInvalid, oDP.Periodicity, oDP.Compression)
            If oReferenceDP Is Nothing Then
                Return False
            End If
            msCountry = oReferenceDP.Country
            msExchange = oReferenceDP.Exchange
            mnSymbolType = oReferenceDP.SymbolType
            ' Any reference left from an earlier resolution is freed first, so at most one data
            ' reference is held at a time.
            If moDataReference IsNot Nothing Then
                goIDataServer.FreeDataReference(moDataReference, Nothing, Nothing)
                moDataReference = Nothing
            End If
            moDataReference = goIDataServer.GetDataReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing, Nothing)
            ' On failure mbSymbolResolved stays False and the next call tries again, although the
            ' country, exchange and type have already been updated.
            If moDataReference Is Nothing Then Return False
            mbSymbolResolved = True
        End If

        '*** Code Update for #1039: no need to change symbol session for datetime plots. Since the plots
        '   will be updated again after session change, it is important that the dp does not change
        '   for this class.
        If String.Compare(oDP.Symbol, msSymbol, True) = 0 And _
            String.Compare(oDP.Country, msCountry, True) = 0 And _
            String.Compare(oDP.Exchange, msExchange, True) = 0 And _
            oDP.SymbolType = mnSymbolType Then
            ' All four keys match without regard to case, for example "msft" and "MSFT", so the
            ' chart already shows this symbol and oDP is left as is.
            Return True
        End If

        ' Reuses the series found during resolution. Only once the symbol is resolved does it need
        ' a lookup by full identity.
        If oReferenceDP Is Nothing Then
            oReferenceDP = oDP.GetDPEx(msSymbol, msCountry, msExchange, mnSymbolType, oDP.Periodicity, oDP.Compression)
            If oReferenceDP Is Nothing Then Return False
        End If
        ' ByRef hands the caller the plottable's own series in place of the chart's.
        oDP = oReferenceDP
        Return True

    End Function

    ''' <summary>
    ''' Maps a single timeframe code, in any letter case, to periodicity and compression, with
    ''' compression 1 in every case. "HD" gives Heikin-Ashi on a daily base. The required outputs
    ''' are always set to invalid and -1. An unknown code returns False and leaves the other outputs
    ''' unchanged. sTimeframe must not be Nothing.
    ''' </summary>
    Private Function ParseTimeframe(ByVal sTimeframe As String, ByRef nPeriodicity As enuPeriodicity, _
     ByRef nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, _
     ByRef nRequiredPeriodicity As enuPeriodicity, ByRef nRequiredCompression As Short) As Boolean

        nRequiredPeriodicity = enuPeriodicity.enuPeriodInvalid
        nRequiredCompression = -1

        Dim sTimeframeUC As String = sTimeframe.ToUpper()
        Select Case sTimeframeUC
            Case "D"
                nPeriodicity = enuPeriodicity.enuPeriodDaily
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = 1
            Case "W"
                nPeriodicity = enuPeriodicity.enuPeriodWeekly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodWeekly
                nBaseCompression = 1
            Case "M"
                nPeriodicity = enuPeriodicity.enuPeriodMonthly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodMonthly
                nBaseCompression = 1
            Case "Q"
                nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodQuarterly
                nBaseCompression = 1
            Case "Y"
                nPeriodicity = enuPeriodicity.enuPeriodYearly
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodYearly
                nBaseCompression = 1
            Case "HD"
                nPeriodicity = enuPeriodicity.enuPeriodHeikinAshi
                nCompression = 1
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
                nBaseCompression = 1
            Case Else
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Default property, so an indexer on a plottable, as in oPlottable(i), reads or writes this.
    ''' It works on the raw Win32 integer, unlike LineColor, which converts to and from Color.
    ''' </summary>
    Default Public Overridable Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            Return CInt(manLineColorChanged(nIndex))
        End Get
        Set(ByVal Value As Integer)
            manLineColorChanged(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the separate changed set only. The current width used by Compare is
    ''' unaffected.
    ''' </summary>
    Public Overridable Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidthChanged(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            manLineWidthChanged(nIndex) = nWidth
        End Set
    End Property

    Public Overridable Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyleChanged(nIndex)
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyleChanged(nIndex) = nStyle
        End Set
    End Property

    ''' <summary>
    ''' Overridable, and read by the constructor before derived constructors run.
    ''' </summary>
    Public Overridable ReadOnly Property NumLines() As Integer Implements INSPlottable.NumLines
        Get
            Return mnNumLines
        End Get
    End Property

    Public Overridable ReadOnly Property LineName(ByVal nIndex As Integer) As String Implements INSPlottable.LineName
        Get
            If masLineName IsNot Nothing Then
                Return masLineName(nIndex)
            Else
                ' Made-up names cover indexes 0 to 8. Any other index uses the number. Example:
                ' index 12 gives "12-th Line".
                Select Case nIndex
                    Case 0
                        Return "First Line"
                    Case 1
                        Return "Second Line"
                    Case 2
                        Return "Third Line"
                    Case 3
                        Return "Fourth Line"
                    Case 4
                        Return "Fifth Line"
                    Case 5
                        Return "Sixth Line"
                    Case 6
                        Return "Seventh Line"
                    Case 7
                        Return "Eighth Line"
                    Case 8
                        Return "Nineth Line"
                End Select
                Return nIndex.ToString & "-th Line"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Grows the name array to fit nIndex and keeps earlier names. Any slots skipped in between
    ''' stay Nothing.
    ''' </summary>
    Public Overridable WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            ' This does not change NumLines, and the array can end up longer than the line count.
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
        End Set
    End Property

    ''' <summary>
    ''' Converts the stored Win32 value back to a Color, so the result has full alpha.
    ''' </summary>
    Public Overridable ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            ' Reads the default array directly, so it needs InitializeDisplaySettings to have
            ' sized it.
            Return System.Drawing.ColorTranslator.FromWin32(CInt(manLineColorDefault(nIndex)))
        End Get
    End Property

    Public Overridable ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyleDefault(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidthDefault(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Stored as a Win32 colour value, so alpha is not kept across set and get.
    ''' </summary>
    Public Overridable Property LineColor(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            Return System.Drawing.ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal nColor As System.Drawing.Color)
            ' Writes only the current colour. The default and changed colours keep their values.
            manLineColor(nIndex) = System.Drawing.ColorTranslator.ToWin32(nColor)
        End Set
    End Property

    ''' <summary>
    ''' Stores whatever GivenProperty is given. This class does not act on it otherwise.
    ''' </summary>
    Public Overridable Property LineProperty(ByVal nIndex As Integer) As GivenProperty
        Get
            Return manPlotProperty(nIndex)
        End Get
        Set(ByVal nProperty As GivenProperty)
            manPlotProperty(nIndex) = nProperty
        End Set
    End Property

    Public Overridable Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyle(nIndex)
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nIndex) = nLineStyle
        End Set
    End Property

    Public Overridable Property LineWidth(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidth(nIndex)
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nIndex) = nLineWidth
        End Set
    End Property

    Public Overridable ReadOnly Property DescriptiveImage() As System.Drawing.Image Implements INSPlottable.DescriptiveImage
        Get
            Return moDescriptiveImage
        End Get
    End Property

    ''' <summary>
    ''' Returns the live array, not a copy.
    ''' </summary>
    Public Overridable ReadOnly Property ArrLineColor() As Integer() Implements INSPlottable.ArrLineColor
        Get
            Return manLineColor
        End Get
    End Property

    ''' <summary>
    ''' Live arrays, like ArrLineColor. Writes through them change the current line settings
    ''' directly.
    ''' </summary>
    Public Overridable ReadOnly Property ArrLineStyle() As enuLineStyle() Implements INSPlottable.ArrLineStyle
        Get
            Return manLineStyle
        End Get
    End Property

    Public Overridable ReadOnly Property ArrLineWidth() As Short() Implements INSPlottable.ArrLineWidth
        Get
            Return manLineWidth
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 with both outputs Nothing when no enum tables were given. When manEnumCount is
    ''' set, the value and name tables must have an entry for nIndex.
    ''' </summary>
    Public Overridable Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        If manEnumCount IsNot Nothing Then
            anValues = manEnumValues(nIndex)
            asNames = masEnumNames(nIndex)
            Return manEnumCount(nIndex)
        Else
            anValues = Nothing
            asNames = Nothing
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Falls back to the optimization minimum when no display minimum array exists.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
        Get
            If mafMinDisplayValue Is Nothing Then
                Return ParameterMinValue(nIndex)
            Else
                Return mafMinDisplayValue(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the optimization maximum when no display maximum array exists.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
        Get
            If mafMaxDisplayValue Is Nothing Then
                Return ParameterMaxValue(nIndex)
            Else
                Return mafMaxDisplayValue(nIndex)
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
        Get
            ' With no unit flags given, every parameter reports False.
            If mabParamUsesUnit Is Nothing Then
                Return False
            Else
                Return mabParamUsesUnit(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The base accepts any parameters and leaves sErrorDescription untouched. Derived classes can
    ''' override this to reject values.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overridable Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Return mnNumParameters
        End Get
        Set(ByVal Value As Integer)
            ' Only the count changes. No array is resized, so the new count must not exceed the
            ' arrays' lengths, because loops such as Compare, ShortNameParam and WarmupPeriod
            ' index up to it.
            mnNumParameters = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            ' Indexes masParamName directly, so it needs the parameters to have been initialised.
            Return masParamName(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Until parameters are initialised, every index reports Float, which also keeps
    ''' SupportsHeatmap from indexing an empty type array.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            If mbParamSet = False Then Return enuParamType.enuParamTypeFloat
            Return manParamType(nIndex)
        End Get
    End Property

    Public Overridable Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        ' Only the fixed value changes. The current value and the default ranges derived from it
        ' keep their values until InitializeParameters runs again.
        mafParamFixValue(nIndex) = fValue
    End Sub

    Public Overridable ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamFixValue(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Live array, which may also be the array the caller passed to InitializeParameters.
    ''' </summary>
    Public Overridable ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            Return mafParamFixValue
        End Get
    End Property

    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterValue
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            ' Used by numeric, enum, plot and boolean parameters. String parameters use
            ' ParameterValueString instead.
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live array, so edits to it change this plottable. The setter copies
    ''' the values in and resizes when the lengths differ.
    ''' </summary>
    Public Overridable Property ArrParameterValue() As Single() Implements INSPlottable.ArrParameterValue
        Get
            Return mafParamValue
        End Get
        Set(ByVal value As Single())
            ' value must not be Nothing. After a resize, an array obtained earlier from the getter
            ' is no longer this plottable's array, while CPlottableSettings always reads the
            ' current field.
            If mafParamValue.Length <> value.Length Then ReDim mafParamValue(value.Length - 1)
            Array.Copy(value, mafParamValue, value.Length)
        End Set
    End Property

    Public Overridable Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            ' A linear search for the stored value among the integer enum values. A value such as
            ' 2.5 matches none, and the getter returns Nothing. The enum tables must be set for
            ' this index.
            For nCounter As Integer = 0 To manEnumCount(nIndex) - 1
                If manEnumValues(nIndex)(nCounter) = mafParamValue(nIndex) Then
                    Return masEnumNames(nIndex)(nCounter)
                End If
            Next nCounter
            Return Nothing
        End Get
        Set(ByVal sValue As String)
            ' An unknown name matches no entry, so the stored value keeps its previous value.
            For nCounter As Integer = 0 To manEnumCount(nIndex) - 1
                If masEnumNames(nIndex)(nCounter) = sValue Then
                    mafParamValue(nIndex) = manEnumValues(nIndex)(nCounter)
                    Exit For
                End If
            Next nCounter
        End Set
    End Property

    Public Overridable Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Dim nCounter As Integer
            ' The id must appear among the first mnNumParametersString entries. The loop exits
            ' with nCounter on the matching slot. Example: index table {3, 5} and nIndex 5 give
            ' slot 1.
            For nCounter = 0 To mnNumParametersString - 1
                If manParamIndexString(nCounter) = nIndex Then Exit For
            Next
            Return masParamValueString(nCounter)
        End Get
        Set(ByVal sValue As String)
            Dim nCounter As Integer
            For nCounter = 0 To mnNumParametersString - 1
                If manParamIndexString(nCounter) = nIndex Then Exit For
            Next
            masParamValueString(nCounter) = sValue
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
        Get
            Dim nCounter As Integer
            ' Same lookup as ParameterValueString, but it reads the fixed strings, which edits to
            ' the current values do not change.
            For nCounter = 0 To mnNumParametersString - 1
                If manParamIndexString(nCounter) = nIndex Then Exit For
            Next
            Return masParamFixValueString(nCounter)
        End Get
    End Property

    ''' <summary>
    ''' Example: parameters 14 and 2 give " (14, 2)", with a leading space. No parameters give "".
    ''' The heatmap parameter shows its range instead of its value.
    ''' </summary>
    Public Overridable Function ParametersDescription() As String
        Dim sRetVal As String = ""

        If mnNumParameters = 0 Then Return ""

        For nIndex As Integer = 0 To mnNumParameters - 1
            ' Unlike ShortNameParam, the heatmap range replaces only numeric parameters here,
            ' because string and enum parameters are matched first.
            Select Case manParamType(nIndex)
                Case enuParamType.enuParamTypeString
                    sRetVal &= ParameterValueString(nIndex) & ", "
                Case enuParamType.enuParamTypeEnum
                    sRetVal &= ParameterValueEnum(nIndex) & ", "
                Case Else
                    If mbHeatMap AndAlso mnHeatmapParameterIndex = nIndex Then
                        ' ToString formats with the current culture, as CStr does in
                        ' ShortNameParam.
                        sRetVal &= mfHeatmapParameterMinimum.ToString & " to " & mfHeatmapParameterMaximum.ToString & ", "
                    Else
                        sRetVal &= mafParamValue(nIndex).ToString & ", "
                    End If
            End Select
        Next

        ' Removes the ", " left after the last entry.
        sRetVal = sRetVal.Substring(0, sRetVal.Length - 2)
        Return " (" & sRetVal & ")"
    End Function

    Public Overridable Property HeatmapParameterIndex() As Integer
        Get
            Return mnHeatmapParameterIndex
        End Get
        Set(ByVal Value As Integer)
            ' No range check is made. Compare, ShortNameParam and ParametersDescription use this
            ' index as given.
            mnHeatmapParameterIndex = Value
        End Set
    End Property

    Public Overridable Property HeatmapParameterMinimum() As Single
        Get
            Return mfHeatmapParameterMinimum
        End Get
        Set(ByVal Value As Single)
            ' Stored as given. Nothing here checks that the minimum stays below the maximum.
            mfHeatmapParameterMinimum = Value
        End Set
    End Property

    Public Overridable Property HeatmapParameterMaximum() As Single
        Get
            Return mfHeatmapParameterMaximum
        End Get
        Set(ByVal Value As Single)
            mfHeatmapParameterMaximum = Value
        End Set
    End Property

    Public Overridable Property HeatmapParameterIncrement() As Single
        Get
            Return mfHeatmapParameterIncrement
        End Get
        Set(ByVal Value As Single)
            mfHeatmapParameterIncrement = Value
        End Set
    End Property

    Public Overridable Property HeatmapLowColor() As System.Drawing.Color
        Get
            Return moHeatmapLowColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Shared with MarketVision, whose Make method also writes this field.
            moHeatmapLowColor = Value
        End Set
    End Property

    Public Overridable Property HeatmapMiddleColor() As System.Drawing.Color
        Get
            Return moHeatmapMiddleColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            moHeatmapMiddleColor = Value
        End Set
    End Property

    Public Overridable Property HeatmapHighColor() As System.Drawing.Color
        Get
            Return moHeatmapHighColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            moHeatmapHighColor = Value
        End Set
    End Property

    Public Overridable Property MTVBinMethod() As enuMTVisionBinMethod
        Get
            Return mnMTVisionBinMethod
        End Get
        Set(ByVal Value As enuMTVisionBinMethod)
            ' Compared as an enum difference in Compare when both plottables use MarketVision.
            mnMTVisionBinMethod = Value
        End Set
    End Property

    Public Overridable Property MTVBinMinimum() As Single
        Get
            Return mfMTVBinMin
        End Get
        Set(ByVal Value As Single)
            mfMTVBinMin = Value
        End Set
    End Property

    Public Overridable Property MTVBinMaximum() As Single
        Get
            Return mfMTVBinMax
        End Get
        Set(ByVal Value As Single)
            mfMTVBinMax = Value
        End Set
    End Property

    Public Overridable Property MTVBinNumbers() As Integer
        Get
            Return mnMTVBinNumbers
        End Get
        Set(ByVal Value As Integer)
            mnMTVBinNumbers = Value
        End Set
    End Property

    ''' <summary>
    ''' Compared ordinally in Compare, with Nothing treated as equal to "".
    ''' </summary>
    Public Overridable Property MTVBinCustom() As String
        Get
            Return msMTVBinCustom
        End Get
        Set(ByVal Value As String)
            msMTVBinCustom = Value
        End Set
    End Property

    Public Overridable Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        ' Writes into the optimization array, which may be the caller's array from
        ' InitializeOptimization.
        mafParamMinValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMaxValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        ' The step used with the optimization range. It starts at 1 or at the band default from
        ' InitializeMinMaxIncArray.
        mafParamIncValue(nIndex) = fValue
    End Sub

    Public Overridable Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        mabParamOptimized(nIndex) = bOptimized
    End Sub

    Public Overridable Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        ' Same array as ParameterOptimizeValue. Every InitializeOptimization call resets it to
        ' zeros.
        mafParamOptimize(nIndex) = fValue
    End Sub

    Public Overridable ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamMinValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            ' Live array. Edits to it change this plottable, and also the display minimum while
            ' the two arrays are shared.
            Return mafParamMinValue
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamMaxValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            Return mafParamMaxValue
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamIncValue(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            Return mafParamIncValue
        End Get
    End Property

    Public Overridable Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamOptimize(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamOptimize(nIndex) = fValue
        End Set
    End Property

    Public Overridable Property ArrayParameterOptimizeValue() As Single()
        Get
            Return mafParamOptimize
        End Get
        Set(ByVal Value As Single())
            ' Replaces the array by reference without a length check. The next
            ' InitializeOptimization replaces it with a new zero array.
            mafParamOptimize = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
        Get
            ' False for every numeric parameter until InitializeOptimization or
            ' SetParameterOptimized turns it on.
            Return mabParamOptimized(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Return mabParamOptimized
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest afMaxParam entry among period-type parameters, or 0 when there are none.
    ''' Example: periods with maxima 14 and 50 give 50. afMaxParam must hold at least
    ''' mnNumParameters entries.
    ''' </summary>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' fWarmupPeriod starts at 0, so negative maxima never raise it.
        Dim fWarmupPeriod As Single
        Dim nIndex As Integer

        ' Parameter types are needed to find the period parameters, so the parameters must be
        ' initialised first.
        If mbParamSet = False Then
            Throw New ApplicationException("WarmupPeriod called without to set the parameters first.")
        End If
        ' Unlike the other loops, this one indexes manParamType directly, so the parameters must
        ' have been set up with a type array, not Nothing.
        For nIndex = 0 To mnNumParameters - 1
            If manParamType(nIndex) = enuParamType.enuParamTypePeriod AndAlso _
             afMaxParam(nIndex) > fWarmupPeriod Then
                fWarmupPeriod = afMaxParam(nIndex)
            End If
        Next
        ' CInt rounds halves to even, so 12.5 becomes 12.
        Return CInt(fWarmupPeriod)

    End Function

    Public Overridable ReadOnly Property PlotType() As enuPlotType Implements INSPlottable.PlotType
        Get
            ' The first key in Compare. The field is protected and set by derived classes.
            Return mnPlotType
        End Get
    End Property

    Public Overridable Property RightClickGraph() As Boolean
        Get
            Return mbRightClickGraph
        End Get
        Set(ByVal Value As Boolean)
            ' Stored flag only. This class does not check it.
            mbRightClickGraph = Value
        End Set
    End Property

    ''' <summary>
    ''' A heatmap needs at least one float, integer or period parameter to sweep.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsHeatmap() As Boolean
        Get
            For nCounter As Integer = 0 To mnNumParameters - 1
                ' ParameterType reports Float while parameters are unset, so the answer is True as
                ' soon as the count is above 0.
                If ParameterType(nCounter) = enuParamType.enuParamTypeFloat OrElse _
                        ParameterType(nCounter) = enuParamType.enuParamTypeInteger OrElse _
                        ParameterType(nCounter) = enuParamType.enuParamTypePeriod Then
                    Return True
                End If
            Next nCounter
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsMarketVision() As Boolean
        Get
            ' The base allows MarketVision for every plottable. Derived classes can override this.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Heatmap plots do not offer a timeframe choice.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return Not Heatmap()
        End Get
    End Property

    Public Overridable Function CompareTo(ByVal oPlottable As INSPlottable) As Integer Implements INSPlottable.CompareTo
        ' oPlottable must also be a CPlottableBase, or Compare throws ArgumentException.
        Return Compare(Me, oPlottable)
    End Function

    ''' <summary>
    ''' Read-only view over the live arrays of one plottable. It is not a snapshot, so it reflects
    ''' any later change to that plottable.
    ''' </summary>
    Public Class CPlottableSettings
        Implements INSPlottableSettings
        ''' <summary>
        ''' A nested class can read the protected fields of the outer plottable. The Arr properties
        ''' below return its fields directly.
        ''' </summary>
        Private moPlottable As CPlottableBase

        Public Sub New(ByVal oPlottable As CPlottableBase)
            moPlottable = oPlottable
        End Sub

        Public ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottableSettings.LineColor
            Get
                ' Raw Win32 colour value, as stored.
                Return CInt(moPlottable.manLineColor(nIndex))
            End Get
        End Property

        Public ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottableSettings.LineStyle
            Get
                ' The indexed getters go through the Overridable properties, so a derived override
                ' affects them, while the Arr properties read the fields and bypass any override.
                Return moPlottable.LineStyle(nIndex)
            End Get
        End Property

        Public ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottableSettings.LineWidth
            Get
                Return moPlottable.LineWidth(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottableSettings.ParameterType
            Get
                ' Reports Float while the plottable's parameters are not set.
                Return moPlottable.ParameterType(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottableSettings.ParameterValue
            Get
                Return moPlottable.ParameterValue(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottableSettings.ParameterValueString
            Get
                Return moPlottable.ParameterValueString(nIndex)
            End Get
        End Property

        Public ReadOnly Property ArrLineColor() As Integer() Implements INSPlottableSettings.ArrLineColor
            Get
                Return moPlottable.manLineColor
            End Get
        End Property

        Public ReadOnly Property ArrLineStyle() As enuLineStyle() Implements INSPlottableSettings.ArrLineStyle
            Get
                Return moPlottable.manLineStyle
            End Get
        End Property

        Public ReadOnly Property ArrLineWidth() As Short() Implements INSPlottableSettings.ArrLineWidth
            Get
                Return moPlottable.manLineWidth
            End Get
        End Property

        Public ReadOnly Property ArrParameterType() As enuParamType() Implements INSPlottableSettings.ArrParameterType
            Get
                ' May be Nothing when the parameters were set up without a type table.
                Return moPlottable.manParamType
            End Get
        End Property

        Public ReadOnly Property ArrParameterValue() As Single() Implements INSPlottableSettings.ArrParameterValue
            Get
                Return moPlottable.mafParamValue
            End Get
        End Property

        Public ReadOnly Property ArrParameterValueString() As String() Implements INSPlottableSettings.ArrParameterValueString
            Get
                ' The copy made by InitializeParametersString, so it holds current string values
                ' rather than fixed ones.
                Return moPlottable.masParamValueString
            End Get
        End Property
    End Class

    Public Overridable Property Library() As CLibraryBase Implements INSPlottable.Library
        Get
            Return moLibrary
        End Get
        Set(ByVal Value As CLibraryBase)
            ' Attaching or removing a library changes what LibraryID, Proprietary and MenuCategory
            ' report.
            moLibrary = Value
        End Set
    End Property

    Public Overridable Property DisplayCaption() As Boolean Implements VT6.INSPlottable.DisplayCaption
        Get
            ' Starts True.
            Return mbDisplayCaption
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayCaption = Value
        End Set
    End Property

    Public Overridable ReadOnly Property SignalsBased() As Boolean Implements VT6.INSPlottable.SignalsBased
        Get
            Return mbSignalsBased
        End Get
    End Property

    Public Overridable ReadOnly Property Compiled() As Boolean Implements INSPlottable.Compiled
        Get
            ' The base always reports True. Derived classes can override this.
            Return True
        End Get
    End Property

    Public Overridable Sub MakeProperietary() Implements INSPlottable.MakeProprietary
        ' Sets only the own flag, which Proprietary reports while no library is attached.
        mbProprietary = True
    End Sub

    '#7772  Moved these from CIndicator
    Public Overridable Property StrategyBlock() As CStrategyBlockBase
        Get
            Return moStrategyBlock
        End Get
        Set(ByVal value As CStrategyBlockBase)
            moStrategyBlock = value
        End Set
    End Property

    Public Overridable Property StrategyName() As String
        Get
            Return msStrategyName
        End Get
        Set(ByVal value As String)
            msStrategyName = value
        End Set
    End Property

    Public Function INSPlottable_WarmupPeriod(ByRef afMaxParam() As Single) As Integer Implements INSPlottable.WarmupPeriod
        ' Goes to the Overridable WarmupPeriod, so a derived override also answers interface
        ' calls.
        Return WarmupPeriod(afMaxParam)
    End Function

#Region " VT6 Implementation"

    Protected ReadOnly Property INSPlottable_LineColorDefault(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColorDefault
        Get
            ' Goes through the Overridable LineColorDefault and hands the interface a Win32
            ' integer.
            Return System.Drawing.ColorTranslator.ToWin32(LineColorDefault(nIndex))
        End Get
    End Property

    ''' <summary>
    ''' The Win32 value is passed through Color in both directions, so alpha is dropped.
    ''' </summary>
    Protected Property INSPlottable_LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColor
        Get
            ' Goes through the Overridable LineColor, so a derived override also answers interface
            ' calls.
            Return System.Drawing.ColorTranslator.ToWin32(LineColor(nIndex))
        End Get
        Set(ByVal Value As Integer)
            LineColor(nIndex) = System.Drawing.ColorTranslator.FromWin32(Value)
        End Set
    End Property

    ''' <summary>
    ''' Copies the outputs through locals and passes them back through the ByRef arguments.
    ''' </summary>
    Public Overridable Function INSPlottable_ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer Implements INSPlottable.ParameterDisplayEnum
        Dim anOutValues As Integer() = Nothing
        Dim asOutNames As String() = Nothing
        Dim nReturnValue As Integer
        ' The outputs are always assigned, and they are Nothing when no enum tables exist.
        nReturnValue = ParameterDisplayEnum(nIndex, anOutValues, asOutNames)
        anValues = anOutValues
        asNames = asOutNames
        Return nReturnValue
    End Function

    ''' <summary>
    ''' Once set, Cloud reports True for the life of the object. This class has no way to turn it
    ''' off.
    ''' </summary>
    Public Overridable Sub MakeCloud()
        mbCloud = True
    End Sub

    ''' <summary>
    ''' By default this sweeps parameter 0 from 6 to 50 in steps of 2, which gives (50 - 6) / 2 + 1
    ''' = 23 values, coloured from red through yellow to green.
    ''' </summary>
    Public Overridable Sub MakeHeatmap() Implements INSPlottable.MakeHeatmap
        mbHeatMap = True
        mnHeatmapParameterIndex = 0
        mfHeatmapParameterMinimum = 6.0
        mfHeatmapParameterMaximum = 50.0
        mfHeatmapParameterIncrement = 2.0
        ' These colours overwrite any that MakeMarketVision set, because both share the three
        ' fields. When both are called, the later call's colours stay.
        moHeatmapLowColor = System.Drawing.Color.Red
        moHeatmapMiddleColor = System.Drawing.Color.Yellow
        moHeatmapHighColor = System.Drawing.Color.Green
    End Sub

    ''' <summary>
    ''' By default this uses 5 bins over 0 to 100, with three custom labels. It shares the heatmap
    ''' colour fields, with a white middle colour.
    ''' </summary>
    Public Overridable Sub MakeMarketVision() Implements INSPlottable.MakeMarketVision
        ' mbHeatMap is not cleared here. If both flags end up True, Compare takes the heatmap
        ' branch, and ShortNameParam still shows the heatmap range.
        mbMarketVision = True
        mnMTVisionBinMethod = enuMTVisionBinMethod.enuAuto
        mfMTVBinMin = 0.0
        mfMTVBinMax = 100.0
        mnMTVBinNumbers = 5
        ' The custom labels are a comma-separated string that Compare orders ordinally.
        msMTVBinCustom = "20, 50, 80"   '#638 changed to 3 middle bin labels
        moHeatmapLowColor = System.Drawing.Color.Red
        moHeatmapMiddleColor = System.Drawing.Color.White
        moHeatmapHighColor = System.Drawing.Color.Green
    End Sub
#End Region

End Class
