' Provides the shared base for chart plottables (formations and indicators). Derived classes call
' the protected Initialize* methods to declare a description, lines, numeric and string
' parameters, display ranges and optimization ranges, and the base keeps these in parallel arrays
' indexed by line or by parameter position. Public properties and the INSPlottable members read
' and edit those arrays, and CPlottableSettings offers a read-only view onto the same arrays.
' Compare orders plottables by plot type, name, parameters, symbol and line appearance, and
' AdjustDP matches a plottable that names its own symbol to a data plotter. Several Initialize*
' methods check flags set by the others, so the order of calls decides which values are generated
' defaults and which survive.
Imports System
Imports System.Collections
Imports System.Drawing

''' <summary>
''' Line colors are kept as Win32 color integers through ColorTranslator and converted to
''' System.Drawing.Color at the property boundary, so alpha is never stored and every color read
''' back is opaque.
''' </summary>
Public MustInherit Class CPlottableBase
    Implements INSPlottable
    Implements IComparable
    Implements IDisposable
    Implements IComparer

#Region "Nested Class: CPlottableSettings"
    ''' <summary>
    ''' Read-only view over another plottable's line and parameter arrays. It holds only a reference
    ''' to the owner, so it always shows the owner's current values, and the array properties hand
    ''' out the owner's live arrays, whose elements callers can still change.
    ''' </summary>
    Public Class CPlottableSettings
        Implements INSPlottableSettings

        Private moPlottable As CPlottableBase

        Public Sub New(ByVal oPlottable As CPlottableBase)
            moPlottable = oPlottable
        End Sub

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
                Return moPlottable.masParamValueString
            End Get
        End Property

        ''' <summary>
        ''' Reads the Win32 color integer straight from the owner's array, whereas the owner's
        ''' LineColor converts it to a Color.
        ''' </summary>
        Public ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottableSettings.LineColor
            Get
                Return moPlottable.manLineColor(nIndex)
            End Get
        End Property

        Public ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottableSettings.LineStyle
            Get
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
                Return moPlottable.ParameterType(nIndex)
            End Get
        End Property

        ''' <summary>
        ''' Has no Implements clause, unlike the properties around it, so it is reached only through
        ''' the class type.
        ''' </summary>
        Public ReadOnly Property ParameterValue(ByVal nIndex As Integer) As Single
            Get
                Return moPlottable.ParameterValue(nIndex)
            End Get
        End Property

        Public ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottableSettings.ParameterValueString
            Get
                Return moPlottable.ParameterValueString(nIndex)
            End Get
        End Property
    End Class
#End Region

#Region "Enum: GivenProperty"
    ''' <summary>
    ''' Per-line value kept in manPlotProperty; the base sets every line to None and otherwise only
    ''' reads or writes it through LineProperty.
    ''' </summary>
    <Runtime.InteropServices.GuidAttribute("F05D666F-9B21-482B-9F78-7FEDB63E8B6E")> _
    Public Enum GivenProperty
        None = 0
        Color = 1
        ColorWidth = 2
        All = 3
    End Enum
#End Region

#Region "Structure: TypeFulcrumPlotInfo"
    ''' <summary>
    ''' Value record holding a line name with color, width and style in the same representation as
    ''' the line arrays, with the color as a Win32 integer.
    ''' </summary>
    Public Structure TypeFulcrumPlotInfo
        Public sName As String
        Public nColor As Integer
        Public nWidth As Short
        Public nStyle As enuLineStyle
    End Structure
#End Region

    ''' <summary>
    ''' Overridable and empty here; Dispose1 forwards the INSPlottable Dispose call to it, so an
    ''' override runs whichever interface the caller uses.
    ''' </summary>
    Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' While set, the library's LibraryID, Proprietary and MenuCategory take precedence over this
    ''' instance's own fields.
    ''' </summary>
    Private moLibrary As CLibraryBase

    ''' <summary>
    ''' Fallback library id, used only while no library object is attached; the
    ''' InitializeDescription overloads without an id store 0.
    ''' </summary>
    Protected mnLibraryId As Integer

    ''' <summary>
    ''' Set by MakeProperietary and ignored while a library is attached.
    ''' </summary>
    Protected mbProprietary As Boolean

    ''' <summary>
    ''' Compares key by key and returns at the first difference: plot type, name, parameter count,
    ''' line count, each parameter's type and value, symbol, then each line's color, style and
    ''' width. Enum, count and width keys return their signed difference rather than -1 or 1, so
    ''' callers may rely only on the sign. For example, two otherwise equal plottables whose first
    ''' parameter values are 14 and 20 give -1. ArgumentException is raised when either argument is
    ''' not a CPlottableBase.
    ''' </summary>
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oPA1 As CPlottableBase
        Dim oPA2 As CPlottableBase
        Dim nParam As Integer
        Dim nLine As Integer
        Dim nFirstColor As Integer
        Dim nSecondColor As Integer
        If (Not TypeOf (x) Is CPlottableBase) Or (Not TypeOf (y) Is CPlottableBase) Then
            Throw New ArgumentException("Invalid object type (!=CPlottableBase).", x.ToString & "; " & y.ToString)
        End If
        oPA1 = CType(x, CPlottableBase)
        oPA2 = CType(y, CPlottableBase)
        If oPA1.PlotType <> oPA2.PlotType Then
            Return CInt(oPA1.PlotType - oPA2.PlotType)
        End If
        If String.Compare(oPA1.Name, oPA2.Name) <> 0 Then
            Return CInt(String.Compare(oPA1.Name, oPA2.Name))
        End If
        ' Both counts are settled before the loops run, so indexing oPA2 with oPA1's counts stays
        ' within the declared ranges.
        If oPA1.NumParameters <> oPA2.NumParameters Then
            Return CInt(oPA1.NumParameters - oPA2.NumParameters)
        End If
        If oPA1.NumLines <> oPA2.NumLines Then
            Return CInt(oPA1.NumLines - oPA2.NumLines)
        End If
        For nParam = 0 To oPA1.NumParameters - 1
            If oPA1.ParameterType(nParam) <> oPA2.ParameterType(nParam) Then
                Return CInt(oPA1.ParameterType(nParam) - oPA2.ParameterType(nParam))
            End If
            ' Numeric-like types compare on their Single value. String parameters compare through
            ' the string slot mapping, because their mafParamValue entry is only a placeholder.
            Select Case oPA1.ParameterType(nParam)
                Case enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeFormation
                    If oPA1.ParameterValue(nParam) > oPA2.ParameterValue(nParam) Then Return 1
                    If oPA1.ParameterValue(nParam) < oPA2.ParameterValue(nParam) Then Return -1
                Case enuParamType.enuParamTypeString
                    If String.Compare(oPA1.ParameterValueString(nParam), oPA2.ParameterValueString(nParam)) <> 0 Then
                        Return String.Compare(oPA1.ParameterValueString(nParam), oPA2.ParameterValueString(nParam))
                    End If
                Case Else
                    Debug.Assert(False, "CPlottableBase.Compare: unknown parameter type")
            End Select
        Next nParam
        ' The symbol is compared only after all parameters are equal, so two plottables on
        ' different symbols still sort together by name and parameters.
        If String.Compare(oPA1.Symbol, oPA2.Symbol) <> 0 Then
            Return CInt(String.Compare(oPA1.Symbol, oPA2.Symbol))
        End If
        For nLine = 0 To oPA1.NumLines - 1
            ' Colors are compared as signed ARGB integers. FromWin32 yields opaque colors, so both
            ' have the high bit set and the order follows the RGB part: red (-65536) is greater
            ' than blue (-16776961), and comparing red with blue gives 1.
            nFirstColor = oPA1.LineColor(nLine).ToArgb
            nSecondColor = oPA2.LineColor(nLine).ToArgb
            If nFirstColor <> nSecondColor Then
                If oPA1.LineColor(nLine).ToArgb > oPA2.LineColor(nLine).ToArgb Then
                    Return 1
                Else
                    Return -1
                End If
            End If
            If oPA1.LineStyle(nLine) <> oPA2.LineStyle(nLine) Then
                Return CInt(oPA1.LineStyle(nLine) - oPA2.LineStyle(nLine))
            End If
            If oPA1.LineWidth(nLine) <> oPA2.LineWidth(nLine) Then
                Return CShort(oPA1.LineWidth(nLine) - oPA2.LineWidth(nLine))
            End If
        Next nLine
        Return 0
    End Function

    ''' <summary>
    ''' Uses this instance as the left side, so a negative result means this plottable sorts first.
    ''' </summary>
    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Compare(Me, obj)
    End Function

    ''' <summary>
    ''' The parameter arrays are parallel and indexed by parameter position. The count can differ
    ''' from their lengths, because NumParameters has a plain setter.
    ''' </summary>
    Protected mnNumParameters As Integer
    Protected masParamName() As String
    Protected manParamType() As enuParamType
    Protected mabParamUsesUnit() As Boolean
    ''' <summary>
    ''' Current values; a string parameter keeps 0 here and its text lives in masParamValueString.
    ''' </summary>
    Protected mafParamValue() As Single
    ''' <summary>
    ''' Becomes True after InitializeParameters. Until then ParameterType reports Float for any
    ''' index and WarmupPeriod throws.
    ''' </summary>
    Private mbParamSet As Boolean

    ' string parameters
    Protected mnNumParametersString As Integer
    ''' <summary>
    ''' Maps string slot k to the parameter position it serves; every string lookup scans it
    ''' linearly.
    ''' </summary>
    Protected manParamIndexString() As Integer
    ''' <summary>
    ''' Current string values, kept apart from masParamFixValueString so that editing a value leaves
    ''' the fixed value intact.
    ''' </summary>
    Protected masParamValueString() As String

    Protected masParamFixValueString() As String

    Private mbParamStringSet As Boolean

    ''' <summary>
    ''' Optimization data per parameter: minimum, maximum, step, fixed value, optimize value and
    ''' whether the parameter takes part.
    ''' </summary>
    Protected mafParamMinValue() As Single
    Protected mafParamMaxValue() As Single
    Protected mafParamIncValue() As Single
    Protected mafParamFixValue() As Single
    Protected mafParamOptimize() As Single
    Protected mabParamOptimized() As Boolean
    ''' <summary>
    ''' Set by InitializeOptimization. Once it is True, InitializeParameters and
    ''' InitializeParameterDisplaySettings stop overwriting the optimization ranges with generated
    ''' defaults.
    ''' </summary>
    Private mbParamOptimizationSet As Boolean

    Protected mnPlotType As enuPlotType = enuPlotType.enuPlotTypeNone
    Protected msName As String
    Protected msShortName As String
    Protected msAbbreviation As String
    Protected msSummary As String
    Protected msDescription As String
    Protected msMenuCategory As String = ""


    ''' <summary>
    ''' An empty symbol makes AdjustDP return True without touching the data plotter.
    ''' </summary>
    Protected msSymbol As String = ""
    Protected msCountry As String = ""
    Protected msExchange As String = ""
    Protected mnSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeInvalid
    ''' <summary>
    ''' False after SetSymbol. AdjustDP sets it once country, exchange and type have been looked up
    ''' from the symbol alone.
    ''' </summary>
    Protected mbSymbolResolved As Boolean

    Protected mbEnabled As Boolean

    Private mbDescriptionSet As Boolean

    Protected mbSignalsBased As Boolean = False

    Protected mbDisplayCaption As Boolean = True

    ''' <summary>
    ''' The per-line arrays are indexed 0 to mnNumLines-1 and hold three sets: defaults, current
    ''' values and a Changed copy. InitializeDisplaySettings seeds all three from the defaults, with
    ''' colors stored as Win32 integers.
    ''' </summary>
    Protected mnNumLines As Integer
    Protected masLineName() As String
    Protected manLineColorDefault() As Integer
    Protected manLineStyleDefault() As enuLineStyle
    Protected manLineWidthDefault() As Short
    Protected manLineColor() As Integer
    Protected manLineStyle() As enuLineStyle
    Protected manLineWidth() As Short
    Protected manLineColorChanged() As Integer
    Protected manLineWidthChanged() As Short
    Protected manLineStyleChanged() As enuLineStyle

    Protected moDescriptiveImage As Image

    ''' <summary>
    ''' One GivenProperty per line, started at None.
    ''' </summary>
    Protected manPlotProperty() As GivenProperty

    Private mbDisplaySettingsSet As Boolean

    ''' <summary>
    ''' Display ranges per parameter, kept apart from the optimization minimum and maximum unless
    ''' InitializeOptimization runs first, in which case the same arrays are shared.
    ''' </summary>
    Protected mafMinDisplayValue() As Single
    Protected mafMaxDisplayValue() As Single
    ''' <summary>
    ''' Enum data per parameter: the number of choices, their integer values and the matching names.
    ''' manEnumCount being Nothing means no parameter has an enum list.
    ''' </summary>
    Protected manEnumCount() As Integer
    Protected manEnumValues()() As Integer
    Protected masEnumNames()() As String

    Private mbParamDisplaySet As Boolean

    Private mbRightClickGraph As Boolean

    ''' <summary>
    ''' Field initializers have run but no Initialize* call has, so NumLines is still 0 here. The
    ''' four line arrays are created empty and the loop body does not execute;
    ''' InitializeDisplaySettings later replaces them with arrays of the right size.
    ''' </summary>
    Public Sub New()
        Dim nLine As Integer
        ReDim manLineColor(NumLines - 1)
        ReDim manLineWidth(NumLines - 1)
        ReDim manLineStyle(NumLines - 1)
        ReDim manPlotProperty(NumLines - 1)
        For nLine = 0 To NumLines - 1
            manLineColor(nLine) = ColorTranslator.ToWin32(LineColorDefault(nLine))
            manLineStyle(nLine) = LineStyleDefault(nLine)
            manLineWidth(nLine) = 1
            manPlotProperty(nLine) = GivenProperty.None
        Next nLine
    End Sub

    ''' <summary>
    ''' Returns every line array to an empty array (not Nothing) and the count to 0, so a derived
    ''' class can declare its lines again with InitializeDisplaySettings.
    ''' </summary>
    Protected Sub ResetLines()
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
    ''' Clears all parameter state and the three set-flags, so the next InitializeParameters,
    ''' InitializeParameterDisplaySettings and InitializeOptimization calls act as first calls and
    ''' generate defaults again. Arrays become empty rather than Nothing, except manEnumCount and
    ''' masEnumNames; with manEnumCount Nothing, ParameterDisplayEnum reports no enum choices.
    ''' </summary>
    Protected Sub ResetParameters()
        ReDim mafMinDisplayValue(-1)
        ReDim mafMaxDisplayValue(-1)
        manEnumCount = Nothing
        ReDim manEnumValues(-1)
        masEnumNames = Nothing
        mbParamDisplaySet = False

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

    ''' <summary>
    ''' Master overload; the others pass library id 0. Summary is reset to empty on every call, and
    ''' the abbreviation is set only by the four-string overload and otherwise keeps its previous
    ''' value.
    ''' </summary>
    Protected Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        mnLibraryId = nLibraryId
        msName = sName
        msShortName = sShortName
        msDescription = sDescription
        msSummary = ""
        mbDescriptionSet = True
    End Sub

    Protected Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        InitializeDescription(0, sName, sShortName, sDescription)
    End Sub

    Protected Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sAbbreviation As String)
        InitializeDescription(0, sName, sShortName, sDescription)
        msAbbreviation = sAbbreviation
    End Sub

    Protected Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        msMenuCategory = sMenuCategory
    End Sub

    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault As Short(), ByVal oDescriptiveImage As Image)
        Dim nLine As Integer
        mnNumLines = nNumLines
        masLineName = asLineName
        ReDim manLineColorDefault(nNumLines - 1)
        ReDim manLineStyleDefault(nNumLines - 1)
        ReDim manLineWidthDefault(nNumLines - 1)
        ReDim manLineColor(nNumLines - 1)
        ReDim manLineStyle(nNumLines - 1)
        ReDim manLineWidth(nNumLines - 1)
        ReDim manPlotProperty(nNumLines - 1)

        ReDim manLineColorChanged(nNumLines - 1)
        ReDim manLineWidthChanged(nNumLines - 1)
        ReDim manLineStyleChanged(nNumLines - 1)

        For nLine = 0 To mnNumLines - 1
            If Not anLineStyleDefault Is Nothing Then
                manLineStyleDefault(nLine) = anLineStyleDefault(nLine)
            Else
                manLineStyleDefault(nLine) = enuLineStyle.enuLineStyleFirst
            End If
            If Not anLineWidthDefault Is Nothing Then
                manLineWidthDefault(nLine) = anLineWidthDefault(nLine)
            Else
                manLineWidthDefault(nLine) = 1
            End If
            If Not anLineColorDefault Is Nothing Then
                manLineColorDefault(nLine) = ColorTranslator.ToWin32(anLineColorDefault(nLine))
            Else
                Select Case nLine Mod 4
                    Case 0
                        manLineColorDefault(nLine) = ColorTranslator.ToWin32(System.Drawing.Color.Red)
                    Case 1
                        manLineColorDefault(nLine) = ColorTranslator.ToWin32(System.Drawing.Color.Green)
                    Case 2
                        manLineColorDefault(nLine) = ColorTranslator.ToWin32(System.Drawing.Color.Blue)
                    Case 3
                        manLineColorDefault(nLine) = ColorTranslator.ToWin32(System.Drawing.Color.Purple)
                End Select
            End If
            manLineColor(nLine) = manLineColorDefault(nLine)
            manLineStyle(nLine) = manLineStyleDefault(nLine)
            manLineWidth(nLine) = manLineWidthDefault(nLine)
            manPlotProperty(nLine) = GivenProperty.None

            manLineColorChanged(nLine) = manLineColorDefault(nLine)
            manLineStyleChanged(nLine) = manLineStyleDefault(nLine)
            manLineWidthChanged(nLine) = manLineWidthDefault(nLine)
        Next nLine
        moDescriptiveImage = oDescriptiveImage
        mbDisplaySettingsSet = True
    End Sub

    ''' <summary>
    ''' Convenience overloads: every argument not passed becomes Nothing, which selects the defaults
    ''' in the master overload.
    ''' </summary>
    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault As Short())
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, Nothing)
    End Sub

    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As System.Drawing.Color)
        InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub

    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String)
        InitializeDisplaySettings(nNumLines, asLineName, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer)
        InitializeDisplaySettings(nNumLines, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal anLineColorDefault() As Drawing.Color)
        InitializeDisplaySettings(nNumLines, Nothing, anLineColorDefault, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Stores the display arrays by reference. If InitializeOptimization has not run yet, it also
    ''' seeds the optimization ranges: minimum and maximum become independent copies of the display
    ''' ranges, and each non-string parameter gets step 1 and is marked not optimized.
    ''' afMinDisplayValue and afMaxDisplayValue must not be Nothing because their lengths are read;
    ''' the enum arrays may be Nothing.
    ''' </summary>
    Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, _
                                                    ByVal afMaxDisplayValue() As Single, _
                                                    ByVal abParamUsesUnit() As Boolean, _
                                                    ByVal anEnumCount() As Integer, _
                                                    ByVal anEnumValues()() As Integer, _
                                                    ByVal asEnumNames()() As String)
        Dim nIndex As Integer
        mafMinDisplayValue = afMinDisplayValue
        mafMaxDisplayValue = afMaxDisplayValue
        mabParamUsesUnit = abParamUsesUnit
        manEnumCount = anEnumCount
        manEnumValues = anEnumValues
        masEnumNames = asEnumNames
        If Not mbParamOptimizationSet Then
            ' These are sized from mnNumParameters, so InitializeParameters should run first for
            ' them to match the parameter count. The minimum and maximum arrays take the display
            ' arrays' own lengths instead.
            ReDim mafParamIncValue(mnNumParameters - 1)
            ReDim mabParamOptimized(mnNumParameters - 1)
            ReDim mafParamOptimize(mnNumParameters - 1)
            ReDim mafParamMinValue(afMinDisplayValue.Length - 1)
            ReDim mafParamMaxValue(afMaxDisplayValue.Length - 1)
            ' Copying rather than sharing the arrays lets the optimization ranges change later
            ' without moving the display ranges.
            Array.Copy(afMinDisplayValue, mafParamMinValue, afMinDisplayValue.Length)
            Array.Copy(afMaxDisplayValue, mafParamMaxValue, afMaxDisplayValue.Length)
            For nIndex = 0 To mnNumParameters - 1
                If manParamType Is Nothing OrElse manParamType(nIndex) <> enuParamType.enuParamTypeString Then
                    mafParamIncValue(nIndex) = 1
                    mabParamOptimized(nIndex) = False
                End If
            Next nIndex
        End If
        mbParamDisplaySet = True
    End Sub
    ''' <summary>
    ''' The shorter overloads leave units and enum lists as Nothing.
    ''' </summary>
    Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, _
                                                    ByVal afMaxDisplayValue() As Single, _
                                                    ByVal abParamUsesUnit() As Boolean)
        InitializeParameterDisplaySettings(afMinDisplayValue, _
                                          afMaxDisplayValue, _
                                          abParamUsesUnit, _
                                          Nothing, _
                                          Nothing, _
                                          Nothing)
    End Sub
    Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, _
                                                    ByVal afMaxDisplayValue() As Single)
        InitializeParameterDisplaySettings(afMinDisplayValue, _
                                          afMaxDisplayValue, _
                                          Nothing, _
                                          Nothing, _
                                          Nothing, _
                                          Nothing)
    End Sub
    ''' <summary>
    ''' Sets one parameter's display range. When nParamID is past the end of either display array,
    ''' both grow with ReDim Preserve. It then re-runs the full overload with the stored arrays, so
    ''' the optimization seeding still applies. mafMinDisplayValue must already exist, at least as
    ''' an empty array.
    ''' </summary>
    Protected Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, _
                                                    ByVal fMinDisplayValue As Single, _
                                                    ByVal fMaxDisplayValue As Single)
        If nParamID >= mafMinDisplayValue.Length OrElse nParamID >= mafMaxDisplayValue.Length Then
            ReDim Preserve mafMinDisplayValue(nParamID)
            ReDim Preserve mafMaxDisplayValue(nParamID)
        End If
        mafMinDisplayValue(nParamID) = fMinDisplayValue
        mafMaxDisplayValue(nParamID) = fMaxDisplayValue
        InitializeParameterDisplaySettings(mafMinDisplayValue, _
                                          mafMaxDisplayValue, _
                                          mabParamUsesUnit, _
                                          manEnumCount, _
                                          manEnumValues, _
                                          masEnumNames)
    End Sub
    ''' <summary>
    ''' Declares or redeclares one parameter. When nParamID is beyond the current count, the
    ''' parallel arrays grow: declaring IDs 0 then 2 gives a count of 3 and leaves position 1 with
    ''' default-valued entries. It then writes the name, type and fixed value and re-runs the array
    ''' overload, so defaults are generated for any new positions.
    ''' </summary>
    Protected Sub InitializeParameters(ByVal nParamID As Integer, ByVal sParamName As String, ByVal nParamType As enuParamType, ByVal fParamFixValue As Single)
        If nParamID >= mnNumParameters Then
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
        InitializeParameters(mnNumParameters, masParamName, manParamType, mafParamFixValue)
    End Sub
    ''' <summary>
    ''' Stores the arrays by reference and rebuilds mafParamValue from the fixed values, so current
    ''' values go back to the fixed ones on every call. Generated ranges from
    ''' InitializeMinMaxIncArray are applied only where nothing was set explicitly. On a first call
    ''' they fill the display and optimization arrays. Once InitializeParameterDisplaySettings or
    ''' InitializeOptimization has run, only positions added since those arrays were sized get
    ''' generated values, so explicit settings survive.
    ''' </summary>
    Protected Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As enuParamType, ByVal afParamFixValue() As Single)
        Dim nIndex As Integer
        Dim afMinValue() As Single = Nothing
        Dim afMaxValue() As Single = Nothing
        Dim afIncValue() As Single = Nothing
        mnNumParameters = nNumParameters
        masParamName = asParamName
        manParamType = anParamType
        mafParamFixValue = afParamFixValue
        ' String parameters keep 0 here; their text is held in the string slots.
        ReDim mafParamValue(nNumParameters - 1)
        For nIndex = 0 To mnNumParameters - 1
            'Old formations that have no parameter types still work
            If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                mafParamValue(nIndex) = mafParamFixValue(nIndex)
            End If
        Next
        ' Must come after mnNumParameters and mafParamFixValue are assigned above, because
        ' InitializeMinMaxIncArray reads both.
        InitializeMinMaxIncArray(anParamType, afMinValue, afMaxValue, afIncValue)
        If Not mbParamDisplaySet OrElse Not mbParamOptimizationSet Then ' set initial parameters, values can be overwritten
            If Not mbParamDisplaySet Then
                ReDim mafMinDisplayValue(mnNumParameters - 1)
                ReDim mafMaxDisplayValue(mnNumParameters - 1)
                For nIndex = 0 To mnNumParameters - 1
                    If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                        mafMinDisplayValue(nIndex) = afMinValue(nIndex)
                        mafMaxDisplayValue(nIndex) = afMaxValue(nIndex)
                    End If
                Next nIndex
            Else
                ' Preserve keeps the explicitly set display values. A shrink drops the trailing
                ' entries, and growth fills only the new tail: going from 2 to 3 parameters fills
                ' index 2 alone.
                If mafMinDisplayValue.Length <> mnNumParameters Then
                    Dim nOldLength As Integer = mafMinDisplayValue.Length
                    ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                    ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
                    If nOldLength < mnNumParameters Then
                        For nIndex = nOldLength To mnNumParameters - 1
                            If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                                mafMinDisplayValue(nIndex) = afMinValue(nIndex)
                                mafMaxDisplayValue(nIndex) = afMaxValue(nIndex)
                            End If
                        Next nIndex
                    End If
                End If
            End If
            If Not mbParamOptimizationSet Then
                ReDim mafParamIncValue(mnNumParameters - 1)
                ReDim mabParamOptimized(mnNumParameters - 1)
                ReDim mafParamOptimize(mnNumParameters - 1)
                ReDim mafParamMinValue(mnNumParameters - 1)
                ReDim mafParamMaxValue(mnNumParameters - 1)
                For nIndex = 0 To mnNumParameters - 1
                    If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                        mafParamIncValue(nIndex) = afIncValue(nIndex)
                        mabParamOptimized(nIndex) = False
                        mafParamMinValue(nIndex) = afMinValue(nIndex)
                        mafParamMaxValue(nIndex) = afMaxValue(nIndex)
                    End If
                Next nIndex
            End If
        ElseIf mbParamDisplaySet AndAlso mbParamOptimizationSet Then ' Set again, values should be set after OK pressed
            If mafMinDisplayValue.Length <> mnNumParameters Then
                Dim nOldLength As Integer = mafMinDisplayValue.Length
                ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
                ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
                If nOldLength < mnNumParameters Then
                    For nIndex = nOldLength To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                            mafMinDisplayValue(nIndex) = afMinValue(nIndex)
                            mafMaxDisplayValue(nIndex) = afMaxValue(nIndex)
                        End If
                    Next nIndex
                End If
            End If
            If mafParamIncValue.Length <> mnNumParameters Then
                Dim nOldLength As Integer = mafParamIncValue.Length
                ReDim Preserve mafParamIncValue(mnNumParameters - 1)
                ReDim Preserve mabParamOptimized(mnNumParameters - 1)
                ReDim Preserve mafParamOptimize(mnNumParameters - 1)
                ReDim Preserve mafParamMinValue(mnNumParameters - 1)
                ReDim Preserve mafParamMaxValue(mnNumParameters - 1)
                If nOldLength < mnNumParameters Then
                    For nIndex = nOldLength To mnNumParameters - 1
                        If anParamType Is Nothing OrElse anParamType(nIndex) <> enuParamType.enuParamTypeString Then
                            mafParamIncValue(nIndex) = afIncValue(nIndex)
                            mabParamOptimized(nIndex) = False
                            mafParamMinValue(nIndex) = afMinValue(nIndex)
                            mafParamMaxValue(nIndex) = afMaxValue(nIndex)
                        End If
                    Next nIndex
                End If
            End If
        End If
        ' ParameterType and WarmupPeriod depend on this flag.
        mbParamSet = True

    End Sub

    ''' <summary>
    ''' Generates a default minimum, maximum and step for each non-string parameter from its fixed
    ''' value, in four bands. Below 1 gives 0 to 1, step 0.25; below 10 gives 1 to 50, step 10;
    ''' below 100 gives 1 to 100, step 25; otherwise 1 to twice the value, with a quarter of that
    ''' maximum as step, rounded by CInt. A fixed value of 101 gives maximum 202 and step CInt(50.5)
    ''' = 50, because CInt rounds halves to even. String parameters keep 0 in all three arrays.
    ''' </summary>
    Private Sub InitializeMinMaxIncArray(ByVal anParamType() As enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)
        Dim nIndex As Integer
        ReDim afMin(mnNumParameters - 1)
        ReDim afMax(mnNumParameters - 1)
        ReDim afInc(mnNumParameters - 1)
        For nIndex = 0 To mnNumParameters - 1
            'Old formations that have no parameter types still work
            If ((anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString)) Then
                If mafParamFixValue(nIndex) < 1 Then
                    afMin(nIndex) = 0
                    afMax(nIndex) = 1
                    afInc(nIndex) = 0.25
                ElseIf mafParamFixValue(nIndex) < 10 Then
                    afMin(nIndex) = 1
                    afMax(nIndex) = CInt(50)
                    afInc(nIndex) = CInt(10)
                ElseIf mafParamFixValue(nIndex) < 100 Then
                    afMin(nIndex) = 1
                    afMax(nIndex) = CInt(100)
                    afInc(nIndex) = CInt(25)
                Else
                    afMin(nIndex) = 1
                    afMax(nIndex) = mafParamFixValue(nIndex) * 2
                    afInc(nIndex) = CInt(afMax(nIndex) / 4)
                End If
            End If
        Next nIndex
    End Sub

    ''' <summary>
    ''' anParamIndexString(k) is the parameter position that string slot k belongs to, and it
    ''' needs at least nNumParametersString entries.
    ''' </summary>
    Protected Sub InitializeParametersString(nNumParametersString As Integer, anParamIndexString As Integer(), asParamFixValueString As String())
        ' Values start as a shallow clone of the fixed strings, so assigning through
        ' ParameterValueString leaves the fixed array untouched. The index array and the fixed
        ' array are kept by reference.
        mnNumParametersString = nNumParametersString
        manParamIndexString = anParamIndexString
        masParamValueString = If(asParamFixValueString Is Nothing, Nothing, CType(asParamFixValueString.Clone(), String()))
        masParamFixValueString = asParamFixValueString
        mbParamStringSet = True
    End Sub

    ''' <summary>
    ''' Sets one parameter's optimization range when nParamID is within the declared count. An
    ''' out-of-range ID changes no value, but the array overload still runs, which marks
    ''' optimization as set and clears the optimize values. The arrays must already exist, as
    ''' InitializeParameters or InitializeParameterDisplaySettings creates them.
    ''' </summary>
    Protected Sub InitializeOptimization(ByVal nParamID As Integer, ByVal fParamMinValue As Single, ByVal fParamMaxValue As Single, ByVal fParamIncValue As Single, ByVal bParamOptimized As Boolean)
        If nParamID < mnNumParameters Then
            mafParamMinValue(nParamID) = fParamMinValue
            mafParamMaxValue(nParamID) = fParamMaxValue
            mafParamIncValue(nParamID) = fParamIncValue
            mabParamOptimized(nParamID) = bParamOptimized
        End If
        InitializeOptimization(mafParamMinValue, mafParamMaxValue, mafParamIncValue, mabParamOptimized)
    End Sub

    ''' <summary>
    ''' Stores the four arrays by reference and marks optimization as set, which stops later
    ''' InitializeParameters and InitializeParameterDisplaySettings calls from regenerating them. If
    ''' display ranges were not set yet, the display arrays become the same array objects as minimum
    ''' and maximum, so later SetParameterMinValue or SetParameterMaxValue calls move the displayed
    ''' range too. mafParamOptimize is reallocated to zeros on every call.
    ''' </summary>
    Protected Sub InitializeOptimization(ByVal afParamMinValue() As Single, ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single, ByVal abParamOptimized() As Boolean)
        mafParamMinValue = afParamMinValue
        mafParamMaxValue = afParamMaxValue
        mafParamIncValue = afParamIncValue
        mabParamOptimized = abParamOptimized
        If Not mbParamDisplaySet Then
            mafMinDisplayValue = afParamMinValue
            mafMaxDisplayValue = afParamMaxValue
        End If
        ReDim mafParamOptimize(mnNumParameters - 1)
        mbParamOptimizationSet = True
    End Sub

#Region "INSPlottable"

#Region "Get/Set Properties"

    ''' <summary>
    ''' Library in which the Formation/Indicator was created.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property LibraryID() As Integer Implements INSPlottable.LibraryID
        Get
            ' An attached library overrides the stored id; Proprietary and MenuCategory follow the
            ' same rule.
            If moLibrary Is Nothing Then
                Return mnLibraryId
            Else
                Return moLibrary.LibraryID
            End If
        End Get
    End Property

    ''' <summary>
    ''' if true the Formation/Indicator is binary and can not be altered.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Proprietary() As Boolean Implements INSPlottable.Proprietary
        Get
            If moLibrary Is Nothing Then
                Return mbProprietary
            Else
                Return moLibrary.Proprietary
            End If
        End Get
    End Property

    Public ReadOnly Property MenuCategory() As String
        Get
            If moLibrary Is Nothing Then
                Return msMenuCategory
            Else
                Return moLibrary.MenuCategory
            End If
        End Get
    End Property

    ''' <summary>
    ''' Name of the Formation/Indicator.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' ShortName of the indicator
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ShortName() As String Implements INSPlottable.ShortName
        Get
            Return msShortName
        End Get
    End Property

    ''' <summary>
    ''' Forwards INSPlottable.Dispose to the overridable Dispose.
    ''' </summary>
    Sub Dispose1() Implements INSPlottable.Dispose
        Dispose()
    End Sub

    ''' <summary>
    ''' Abbreviation of the indicator
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Abbreviation() As String Implements INSPlottable.Abbreviation
        Get
            Return msAbbreviation
        End Get
    End Property
    ''' <summary>
    ''' ShortName of the indicator with current parameter values
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ShortNameParam() As String Implements INSPlottable.ShortNameParam
        Get
            ' Appends the current parameter values in parentheses, each formatted by
            ' GetParamValue: a short name of "MA" with values 14 and 3 gives "MA (14, 3)". An
            ' empty or Nothing short name comes back unchanged without values, and so does any
            ' name when there are no parameters.
            Dim nParam As Integer
            Dim sName As String
            sName = msShortName
            If Not sName Is Nothing AndAlso sName.Length > 0 Then
                If mnNumParameters > 0 Then
                    sName &= " ("
                    ' Stops one short of the last parameter, which is appended after the loop with
                    ' the closing parenthesis, so no trailing separator appears.
                    For nParam = 0 To mnNumParameters - 2
                        sName &= GetParamValue(nParam) & ", "
                    Next nParam
                    sName &= GetParamValue(mnNumParameters - 1) & ")"
                End If
            End If
            Return sName
        End Get
    End Property

    ''' <summary>
    ''' Formats one parameter by its type. String parameters go through the slot mapping. Enum
    ''' parameters give the name matching their value, or Nothing when no entry matches, which
    ''' concatenates as empty text. All others use CStr, which follows the current culture's number
    ''' format.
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
    ''' A full summary of the formation/indicator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property Summary() As String Implements INSPlottable.Summary
        Get
            Return msSummary
        End Get
    End Property

    ''' <summary>
    ''' A abbreviated description of the Formation/Indicator.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Description() As String Implements INSPlottable.Description
        Get
            Return msDescription
        End Get
    End Property

    ''' <summary>
    ''' Value true or false indicates if the Formation/Indicator is enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean Implements INSPlottable.Enabled
        Get
            Return mbEnabled
        End Get
        Set(ByVal value As Boolean)
            mbEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Clears the resolved flag so the next AdjustDP looks the symbol up again. Country must not be
    ''' Nothing, though this is checked only in debug builds.
    ''' </summary>
    Public Sub SetSymbol(ByVal sSymbol As String, _
                         ByVal sCountry As String, _
                         ByVal sExchange As String, _
                         ByVal nSymbolType As enuSymbolType) Implements INSPlottable.SetSymbol
        Debug.Assert(Not sCountry Is Nothing)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mbSymbolResolved = False
    End Sub
    ''' <summary>
    ''' Individual stock symbol this plottable is attached to. If an empty string, then plottable is attached to the MDP for the user selected graph.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Symbol() As String Implements INSPlottable.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String Implements INSPlottable.Country
        Get
            Return msCountry
        End Get
    End Property


    Public ReadOnly Property Exchange() As String Implements INSPlottable.Exchange
        Get
            Return msExchange
        End Get

    End Property


    ''' <summary>
    ''' Explains the type of symbol, such as stock or mutual Formation/Indicator.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SymbolType() As enuSymbolType Implements INSPlottable.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property
    ''' <summary>
    ''' Adjust a data plotter to a symbol. This sets a MDP to one of the DPs member of the MDP (to the symbol this plottable applies to). The symbol is thereby found this way
    ''' Example: if a plottable with an IBM symbol is plotted, which has a Nasdaq15 symbol and the MDP is set to AMEX15, then the currently for IBM defined DP (Nasdaq15 for example) is looked up
    ''' and the MDP is set to this DP and TRUE is returned. If no such DP exists, then FALSE is returned.
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean
        ' Resolution happens at most once per SetSymbol. The first call asks GetDPEx for the
        ' symbol alone, at the chart's periodicity and compression, and copies the found country,
        ' exchange and type. If oDP already matches all four fields, with text compared
        ' case-insensitively, it is kept. Otherwise oDP is replaced by the plotter found while
        ' resolving, or by a fresh lookup with the full identity when resolution happened on an
        ' earlier call. False means no matching plotter was found, and oDP is left unchanged.
        Dim oDP2 As CNSDPBase = Nothing
        If msSymbol.Length = 0 Then Return True ' nothing to do on a MDP Plottable
        If Not mbSymbolResolved Then
            oDP2 = oDP.GetDPEx(msSymbol, "", "", enuSymbolType.enuSymbolTypeInvalid, oDP.Periodicity, oDP.Compression)
            If oDP2 Is Nothing Then
                Return False
            End If
            msCountry = oDP2.Country
            msExchange = oDP2.Exchange
            mnSymbolType = oDP2.SymbolType
            mbSymbolResolved = True
        End If

        If String.Compare(oDP.Symbol, msSymbol, True) = 0 And _
            String.Compare(oDP.Country, msCountry, True) = 0 And _
            String.Compare(oDP.Exchange, msExchange, True) = 0 And _
            oDP.SymbolType = mnSymbolType Then
            ' this is the symbol to be kept
            Return True
        End If
        ' On the resolving call oDP2 already holds the found plotter, so a second lookup is needed
        ' only on later calls.
        If oDP2 Is Nothing Then
            oDP2 = oDP.GetDPEx(msSymbol, msCountry, msExchange, mnSymbolType, oDP.Periodicity, oDP.Compression)
            If oDP2 Is Nothing Then
                Return False
            End If
        End If
        oDP = oDP2
        Return True
    End Function


    ''' <summary>
    ''' Number of Lines of this Formation/Indicator.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property NumLines() As Integer Implements INSPlottable.NumLines
        Get
            Return mnNumLines
        End Get
    End Property

    ''' <summary>
    ''' Name of the provided line 0 is the first and NumLines-1 the last.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property LineName(ByVal nIndex As Integer) As String Implements INSPlottable.LineName
        Get
            ' Once a name array exists, nIndex must lie within it. Without one, indexes 0 to 8 get
            ' fixed English names and higher ones a generated name: index 12 gives "12-th Line".
            If Not masLineName Is Nothing Then
                Return masLineName(nIndex)
            Else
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
                    Case Else
                        Return CStr(nIndex) & "-th Line"
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' Name of the provided line 0 is the first and NumLines-1 the last.
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            ' Grows the name array as needed. Setting index 3 when no array exists creates four
            ' entries with the first three Nothing, and from then on LineName returns Nothing for
            ' those indexes instead of generated names.
            If Not masLineName Is Nothing Then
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
    ''' Default property, so plottable(i) reads or writes this Win32 color integer. The Changed
    ''' arrays are separate from the current line values and start as copies of the defaults;
    ''' nothing in the base copies them into the current values.
    ''' </summary>
    Default Public Overloads Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            Return manLineColorChanged(nIndex)
        End Get
        Set(ByVal Value As Integer)
            manLineColorChanged(nIndex) = Value
        End Set
    End Property

    Public Overloads Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidthChanged(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            manLineWidthChanged(nIndex) = nWidth
        End Set
    End Property

    Public Overloads Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyleChanged(nIndex)
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyleChanged(nIndex) = nStyle
        End Set
    End Property


    ''' <summary>
    ''' Converts the stored Win32 integer back into an opaque Color.
    ''' </summary>
    Public ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Drawing.Color
        Get
            Return ColorTranslator.FromWin32(manLineColorDefault(nIndex))
        End Get
    End Property


    Public ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyleDefault
        Get
            Return manLineStyleDefault(nIndex)
        End Get
    End Property


    Public ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidthDefault
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Stores the color as a Win32 integer, so alpha is dropped: a half-transparent red reads back
    ''' as opaque red.
    ''' </summary>
    Public Overloads Property LineColor(ByVal nIndex As Integer) As Drawing.Color
        Get
            Return ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal nColor As Drawing.Color)
            manLineColor(nIndex) = ColorTranslator.ToWin32(nColor)
        End Set
    End Property


    Public Overloads Property LineProperty(ByVal nIndex As Integer) As GivenProperty
        Get
            Return manPlotProperty(nIndex)
        End Get
        Set(ByVal nProperty As GivenProperty)
            manPlotProperty(nIndex) = nProperty
        End Set
    End Property


    Public Overloads Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyle
        Get
            Return manLineStyle(nIndex)
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nIndex) = nLineStyle
        End Set
    End Property


    Public Overloads Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidth
        Get
            Return manLineWidth(nIndex)
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nIndex) = nLineWidth
        End Set
    End Property


    Public ReadOnly Property DescriptiveImage() As Drawing.Image
        Get
            Return moDescriptiveImage
        End Get
    End Property

    ''' <summary>
    ''' These return the live arrays, so element changes alter this plottable directly.
    ''' </summary>
    Public ReadOnly Property ArrLineColor() As Integer()
        Get
            Return manLineColor
        End Get
    End Property

    Public ReadOnly Property ArrLineStyle() As enuLineStyle()
        Get
            Return manLineStyle
        End Get
    End Property

    Public ReadOnly Property ArrLineWidth() As Short()
        Get
            Return manLineWidth
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of enum choices for a parameter and hands back that parameter's value and
    ''' name arrays by reference. When no enum data was supplied at all, it returns 0 with both
    ''' outputs Nothing. Whenever manEnumCount is set, the enum arrays must cover nIndex.
    ''' </summary>
    Public Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        Debug.Assert(nIndex >= 0 And nIndex < mnNumParameters)
        If Not manEnumCount Is Nothing Then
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
    ''' Falls back to the optimization minimum only when no display array exists. After
    ''' ResetParameters the array is empty rather than Nothing, so no fallback happens then.
    ''' </summary>
    Public ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMin
        Get
            If mafMinDisplayValue Is Nothing Then
                Return ParameterMinValue(nIndex)
            Else
                Return mafMinDisplayValue(nIndex)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Same fallback rule as ParameterDisplayMin, using the optimization maximum.
    ''' </summary>
    Public ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMax
        Get
            If mafMaxDisplayValue Is Nothing Then
                Return ParameterMaxValue(nIndex)
            Else
                Return mafMaxDisplayValue(nIndex)
            End If
        End Get
    End Property


    Public ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterUsesUnit
        Get
            If mabParamUsesUnit Is Nothing Then
                Return False
            Else
                Return mabParamUsesUnit(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The base accepts every parameter combination and leaves sErrorDescription unchanged.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean Implements INSPlottable.ValidParameters
        Return True
    End Function


    ''' <summary>
    ''' The setter changes only the count. No parameter array is resized, so indexes up to the new
    ''' count may not exist in the arrays.
    ''' </summary>
    Public Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Return mnNumParameters
        End Get
        Set(ByVal nNumParameters As Integer)
            mnNumParameters = nNumParameters
        End Set
    End Property

    Public ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return masParamName(nIndex)
        End Get
    End Property

    Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            ' Before InitializeParameters, every index reports Float, even one past the declared
            ' count.
            If Not mbParamSet Then
                Return enuParamType.enuParamTypeFloat
            Else
                Return manParamType(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Changes only the fixed value; the current value in mafParamValue stays as it is.
    ''' </summary>
    Public Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamFixValue(nIndex) = fValue
    End Sub
    Public ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterFixedValue
        Get
            Return mafParamFixValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            Return mafParamFixValue
        End Get
    End Property

    Public Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterValue
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' The setter copies into this object's own array, reallocating it when the lengths differ, so
    ''' later changes to the caller's array do not reach the plottable. The getter returns the live
    ''' array.
    ''' </summary>
    Public Property ArrParameterValue() As Single()
        Get
            Return mafParamValue
        End Get
        Set(ByVal Value As Single())
            If mafParamValue.Length <> Value.Length Then
                ReDim mafParamValue(Value.Length - 1)
            End If
            Array.Copy(Value, mafParamValue, Value.Length)
        End Set
    End Property

    ''' <summary>
    ''' Enum values are matched against the Single value by equality, so the value must equal one of
    ''' the listed integers exactly: 3.0 matches 3, while 3.5 matches nothing and yields Nothing.
    ''' The setter looks the name up and leaves the value unchanged when the name is not listed.
    ''' Both need enum data for nIndex.
    ''' </summary>
    Public Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            Dim nEnumIndex As Integer
            For nEnumIndex = 0 To manEnumCount(nIndex) - 1
                If manEnumValues(nIndex)(nEnumIndex) = mafParamValue(nIndex) Then
                    Return masEnumNames(nIndex)(nEnumIndex)
                End If
            Next nEnumIndex
            Return Nothing
        End Get
        Set(ByVal sValue As String)
            Dim nEnumIndex As Integer
            For nEnumIndex = 0 To manEnumCount(nIndex) - 1
                If masEnumNames(nIndex)(nEnumIndex) = sValue Then
                    mafParamValue(nIndex) = manEnumValues(nIndex)(nEnumIndex)
                    Exit Property
                End If
            Next nEnumIndex
        End Set
    End Property


    ''' <summary>
    ''' Translates a parameter position into its string slot by scanning manParamIndexString: with
    ''' {2, 4}, parameter 4 uses slot 1. The position must be one of the mapped ones, and the
    ''' assertion checks this only in debug builds.
    ''' </summary>
    Public Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterValueString
        Get
            Dim nStringIndex As Integer
            For nStringIndex = 0 To mnNumParametersString - 1
                If manParamIndexString(nStringIndex) = nIndex Then Exit For
            Next nStringIndex
            Debug.Assert(nStringIndex < mnNumParametersString)
            Return masParamValueString(nStringIndex)
        End Get
        Set(ByVal sValue As String)
            Dim nStringIndex As Integer
            For nStringIndex = 0 To mnNumParametersString - 1
                If manParamIndexString(nStringIndex) = nIndex Then Exit For
            Next nStringIndex
            Debug.Assert(nStringIndex < mnNumParametersString)
            masParamValueString(nStringIndex) = sValue
        End Set
    End Property

    ''' <summary>
    ''' Uses the same slot lookup but reads the fixed strings instead of the current ones.
    ''' </summary>
    Public ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterFixedValueString
        Get
            Dim nStringIndex As Integer
            For nStringIndex = 0 To mnNumParametersString - 1
                If manParamIndexString(nStringIndex) = nIndex Then Exit For
            Next nStringIndex
            Debug.Assert(nStringIndex < mnNumParametersString)
            Return masParamFixValueString(nStringIndex)
        End Get
    End Property

    ''' <summary>
    ''' Builds " (v1, v2, ...)" with a leading space by appending each value followed by ", ", then
    ''' cutting the last two characters: values 14 and 3 give " (14, 3)". Numbers use
    ''' Single.ToString, enums their name and strings their slot value. With no parameters it
    ''' returns an empty string before the cut could fail.
    ''' </summary>
    Public Function ParametersDescription() As String
        Dim nIndex As Integer
        Dim sParam As String = ""
        If mnNumParameters = 0 Then Return ""
        For nIndex = 0 To mnNumParameters - 1
            Select Case manParamType(nIndex)
                Case enuParamType.enuParamTypeEnum
                    sParam &= ParameterValueEnum(nIndex) & ", "
                Case enuParamType.enuParamTypeString
                    sParam &= ParameterValueString(nIndex) & ", "
                Case Else
                    sParam &= mafParamValue(nIndex).ToString & ", "
            End Select
        Next nIndex
        sParam = sParam.Substring(0, sParam.Length - 2)
        Return " (" & sParam & ")"
    End Function

#End Region

#Region "Parameter Optimization"

    ''' <summary>
    ''' The optimization setters write into the current arrays. If InitializeOptimization ran before
    ''' the display ranges were set, those arrays are also the display arrays.
    ''' </summary>
    Public Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMinValue(nIndex) = fValue
    End Sub

    Public Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamMaxValue(nIndex) = fValue
    End Sub

    Public Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        mafParamIncValue(nIndex) = fValue
    End Sub

    Public Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        mabParamOptimized(nIndex) = bOptimized
    End Sub

    Public ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMinValue
        Get
            Return mafParamMinValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            Return mafParamMinValue
        End Get
    End Property


    Public ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMaxValue
        Get
            Return mafParamMaxValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            Return mafParamMaxValue
        End Get
    End Property


    Public ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterIncrementValue
        Get
            Return mafParamIncValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            Return mafParamIncValue
        End Get
    End Property


    Public Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamOptimize(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamOptimize(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's array by reference, unlike ArrParameterValue, which copies.
    ''' </summary>
    Public Property ArrayParameterOptimizeValue() As Single()
        Get
            Return mafParamOptimize
        End Get
        Set(ByVal afValue() As Single)
            mafParamOptimize = afValue
        End Set
    End Property


    Public ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterOptimized
        Get
            Return mabParamOptimized(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Return mabParamOptimized
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns the largest entry of afMaxParam among parameters of type Period, as an Integer.
    ''' afMaxParam is indexed by parameter position and must cover every parameter. With no Period
    ''' parameters, or only values at or below 0, the result is 0 because fMax starts at 0. CInt
    ''' rounds halves to even, so 20.5 gives 20.
    ''' </summary>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim fMax As Single
        Dim nParam As Integer
        If Not mbParamSet Then
            Throw New ApplicationException("WarmupPeriod called without to set the parameters first.")
        End If
        For nParam = 0 To mnNumParameters - 1
            If manParamType(nParam) = enuParamType.enuParamTypePeriod Then
                If afMaxParam(nParam) > fMax Then
                    fMax = afMaxParam(nParam)
                End If
            End If
        Next nParam
        Return CInt(fMax)
    End Function


    ''' <summary>
    ''' Overridable; the base returns mnPlotType, which stays None unless a derived class assigns
    ''' it.
    ''' </summary>
    Public Overridable ReadOnly Property PlotType() As enuPlotType Implements INSPlottable.PlotType
        Get
            Return mnPlotType
        End Get
    End Property


    Public Property RightClickGraph() As Boolean
        Get
            Return mbRightClickGraph
        End Get
        Set(ByVal bRightClickGraph As Boolean)
            mbRightClickGraph = bRightClickGraph
        End Set
    End Property
    ''' <summary>
    ''' Routes INSPlottable comparison to Compare; an INSPlottable that is not a CPlottableBase
    ''' raises ArgumentException.
    ''' </summary>
    Public Function CompareTo1(ByVal oPlottable As INSPlottable) As Integer Implements INSPlottable.CompareTo
        Return Compare(Me, oPlottable)
    End Function

#End Region
    ''' <summary>
    ''' Instance of the library.
    ''' </summary>
    Public Property Library() As CLibraryBase
        Get
            Return moLibrary
        End Get
        Set(ByVal oLibrary As CLibraryBase)
            moLibrary = oLibrary
        End Set
    End Property
    ''' <summary>
    ''' Indicates if the formation/indicator has the caption active
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DisplayCaption() As Boolean
        Get
            Return mbDisplayCaption
        End Get
        Set(ByVal value As Boolean)
            mbDisplayCaption = value
        End Set
    End Property

    Public ReadOnly Property SignalsBased As Boolean Implements INSPlottable.SignalsBased
        Get
            Return mbSignalsBased
        End Get
    End Property


    Public Overridable ReadOnly Property Compiled() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Sets only the local flag; Proprietary still reports the library's value while a library is
    ''' attached.
    ''' </summary>
    Protected Sub MakeProperietary()
        mbProprietary = True
    End Sub

    ''' <summary>
    ''' The interface call goes through the overridable WarmupPeriod, so a derived override applies
    ''' here as well.
    ''' </summary>
    Function WarmupPeriod1(ByRef afMaxParam() As Single) As Integer Implements INSPlottable.WarmupPeriod
        Return WarmupPeriod(afMaxParam)
    End Function
    ''' <summary>
    ''' The interface versions exchange colors as Win32 integers and convert through the Color-typed
    ''' properties, a round trip that drops alpha.
    ''' </summary>
    Private ReadOnly Property LineColorDefault1(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColorDefault
        Get
            Return ColorTranslator.ToWin32(LineColorDefault(nIndex))
        End Get
    End Property
    Private Property LineColor1(ByVal nIndex As Integer) As Integer Implements INSPlottable.LineColor
        Get
            Return ColorTranslator.ToWin32(LineColor(nIndex))
        End Get
        Set(ByVal nValue As Integer)
            LineColor(nIndex) = ColorTranslator.FromWin32(nValue)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to ParameterDisplayEnum through local variables, then copies the results into the
    ''' interface's ByRef outputs.
    ''' </summary>
    Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer Implements INSPlottable.ParameterDisplayEnum
        Dim anValues_ As Integer() = Nothing
        Dim asNames_ As String() = Nothing
        Dim nReturn As Integer = ParameterDisplayEnum(nIndex, anValues_, asNames_)
        anValues = anValues_
        asNames = asNames_
        Return nReturn
    End Function
End Class
