''' <summary>
''' Abstract base for every chart indicator. It holds description, line appearance, parameter values
''' with display and optimisation ranges, heatmap settings and the bound symbol. Subclasses fill
''' these through the Initialize* methods. Instances are ordered by Compare.
''' </summary>
Public MustInherit Class CPlottableBase
	Implements INSPlottable, IComparable, IComparer, IDisposable

	''' <summary>
	''' Read-only view onto a plottable. The Arr* properties return its live arrays, so element
	''' writes through them change the plottable.
	''' </summary>
	Public Class CPlottableSettings
        Implements INSPlottableSettings

        Private moPlottable As CPlottableBase

		Public Sub New(ByVal oPlottable As CPlottableBase)

			moPlottable = oPlottable

		End Sub

        Public ReadOnly Property ArrLineColor() As Integer() Implements INSPlottableSettings.ArrLineColor
            Get
                ArrLineColor = moPlottable.manLineColor
            End Get
        End Property

        Public ReadOnly Property ArrLineStyle() As enuLineStyle() Implements INSPlottableSettings.ArrLineStyle
            Get
                ArrLineStyle = moPlottable.manLineStyle
            End Get
        End Property

        Public ReadOnly Property ArrLineWidth() As Short() Implements INSPlottableSettings.ArrLineWidth
            Get
                ArrLineWidth = moPlottable.manLineWidth
            End Get
        End Property

        Public ReadOnly Property ArrParameterType() As enuParamType() Implements INSPlottableSettings.ArrParameterType
            Get
                ArrParameterType = moPlottable.manParamType
            End Get
        End Property

        Public ReadOnly Property ArrParameterValue() As Single() Implements INSPlottableSettings.ArrParameterValue
            Get
                ArrParameterValue = moPlottable.mafParamValue
            End Get
        End Property

        Public ReadOnly Property ArrParameterValueString() As String() Implements INSPlottableSettings.ArrParameterValueString
            Get
                ArrParameterValueString = moPlottable.masParamValueString
            End Get
        End Property

        Public ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer Implements INSPlottableSettings.LineColor
			Get

                ' Returns the stored Win32 value, unlike the plottable's own LineColor, which
                ' returns a Color.
                LineColor = moPlottable.manLineColor(nIndex)

			End Get
		End Property

		Public ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottableSettings.LineStyle
			Get

                LineStyle = moPlottable.LineStyle(nIndex)

			End Get
		End Property

		Public ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottableSettings.LineWidth
			Get

                LineWidth = moPlottable.LineWidth(nIndex)

			End Get
		End Property

		Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottableSettings.ParameterType
			Get

                ParameterType = moPlottable.ParameterType(nIndex)

			End Get
		End Property

		Public ReadOnly Property ParameterValue(ByVal nIndex As Integer) As Single
			Get

                ParameterValue = moPlottable.ParameterValue(nIndex)

			End Get
		End Property

		Public ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottableSettings.ParameterValueString
			Get

                ParameterValueString = moPlottable.ParameterValueString(nIndex)

			End Get
		End Property
	End Class

	<System.Runtime.InteropServices.Guid("E8EDB2F0-8116-4CD4-A50D-C04F76035CC3")>
	Public Enum GivenProperty
		None = 0
		Color = 1
		ColorWidth = 2
		All = 3
	End Enum

	Public Structure TypeFulcrumPlotInfo
		Dim sName As String
		Dim nColor As Integer
		Dim nWidth As Short
		Dim nStyle As enuLineStyle
	End Structure

    Private moLibrary As CLibraryBase

    ' Library Identifier
    Protected mnLibraryId As Integer

    ' Proprietary Indicator
    Protected mbProprietary As Boolean

    ' Heatmap Indicator
    Protected mbHeatMap As Boolean

    ' ### Section "Description" ###
    ' Short Name
    Protected msName As String
    Protected msShortName As String
    Protected msAbbreviation As String

    ' Summary (e.g. student, science)
    Protected msSummary As String

    ' Description
    Protected msDescription As String

    ' Menu Category
    Protected msMenuCategory As String = ""

    ' Global Enabled/Disabled Indicator
    Protected mbEnabled As Boolean
    ' Indicator, if the description was initialized
    Private mbDescriptionSet As Boolean

    ' New : Signal Based. A signal shares the same properties like a plottable but works on the upper level (systems).
    '       A signal returns always either true or false, plus possible parameters.
    Protected mbSignalsBased As Boolean

    ' Title
    ' This is the prefix of the caption, e.g. "RSI period xx in yy"
    ' Default title is the name of the plottable. Reset from the current systemplot object.
    Protected mbDisplayCaption As Boolean = True

    ' Parent Reference to the corresponding systemplot object  This is set as soon as 
    ' the system/plottable pair is being initialized. Use to get access to the main
    ' program whenever necessary from the plottable object.
    Protected moParent As CSystemPlotBase

    Protected mfCrosshairValue As Single = 0

    ' ### Section "Display settings" ###
    ' Number of Lines
    Protected mnNumLines As Integer
    ' Line names (default: 1st Line, 2nd Line, 3rd Line..., e.g. DIF,  DEA)
    Protected masLineName() As String
    ' Default colors of the lines
    Protected manLineColorDefault() As Integer
    ' Default line style of the lines
    Protected manLineStyleDefault() As enuLineStyle
    ' Default widths of the lines
    Protected manLineWidthDefault() As Short

    ' Current colors of the lines
    Protected manLineColor() As Integer
    ' Current line style of the lines
    Protected manLineStyle() As enuLineStyle
    ' Current widths of the lines
    Protected manLineWidth() As Short

    ' In/Out Plugin Compatibility
    Protected manLineColorChanged() As Integer
    Protected manLineWidthChanged() As Short
    Protected manLineStyleChanged() As enuLineStyle


    ' Descriptive image (e.g. schematic image) of a plottable
    Protected moDescriptiveImage As Image

    ' ### Section "Parameter display settings" ###
    ' Indicator, if the parameter display was initialized
    Private mbDisplaySettingsSet As Boolean
    ' Minimum Value (for display purposes)
    Protected mafMinDisplayValue() As Single
    ' Maximum Value (for display purposes)
    Protected mafMaxDisplayValue() As Single
    ' Count of valid settings for Enum parameters
    Protected manEnumCount() As Integer
    ' Array of value indices for Enum parameters
    Protected manEnumValues()() As Integer
    ' Array of value names for Enum parameters
    Protected masEnumNames()() As String

    ' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
    ' Indicator, if the pre-canned parameters were set (either successful or 
    ' unsuccessful) and true if parameters are not needed (no parameters).
    Private mbParamDisplaySet As Boolean
    ' Number of parameters
    Protected mnNumParameters As Integer
    ' Name of the parameters
    Protected masParamName() As String
    ' Parameter types
    Protected manParamType() As enuParamType
    ' Does the parameter have to take into account the unit setting
    Protected mabParamUsesUnit() As Boolean
    ' Current parameter values
    Protected mafParamValue() As Single
    ' Indicator, if the pre-canned parameters were set (either successful or 
    ' unsuccessful) and true if parameters are not needed (no parameters). In 
    ' addition the "Description" section has to be set first
    Private mbParamSet As Boolean
    ' Number of string parameters
    Protected mnNumParametersString As Integer
    ' Array of parameter indices to the string parameters
    Protected manParamIndexString() As Integer
    ' List containing the string values of the string parameters
    Protected masParamValueString() As String
    ' Fixed list containing the string values of the string parameters
    Protected masParamFixValueString() As String
    ' Indicator, if the parameter display strings were set
    Private mbParamStringSet As Boolean
    ' Minimum values used for optimization purposes
    Protected mafParamMinValue() As Single
    ' Maximum value used for optimization purposes
    Protected mafParamMaxValue() As Single
    ' Increment value used for optimization purposes
    Protected mafParamIncValue() As Single
    ' Fixed values, to define restart values for the optimization runs
    Protected mafParamFixValue() As Single
    ' Suggested parameter settings determined by the previous optimization
    Protected mafParamOptimize() As Single
    ' Is the parameter selected for optimization
    Protected mabParamOptimized() As Boolean
    ' Indicator, if the optimization settings were set (either successful or 
    ' unsuccessful). In addition the "Parameters" section has to be set first
    Private mbParamOptimizationSet As Boolean
    ' Heatmap  Parameter Data
    Protected mnHeatmapParameterIndex As Integer
    Protected mfHeatmapParameterMinimum As Single
    Protected mfHeatmapParameterMaximum As Single
    Protected mfHeatmapParameterIncrement As Single
    Protected moHeatmapLowColor As Color
    Protected moHeatmapMiddleColor As Color
    Protected moHeatmapHighColor As Color

    ' flagged to allow Right-click graphs to be used
    Private mbRightClickGraph As Boolean

    ' Type of plottable -- default is Stock; can be plottable, ...
    Protected mnPlotType As enuPlotType = enuPlotType.enuPlotTypeNone

    ' Symbol on which to process. 
    ' Filled with the symbol - as requested - in case the symbol resolution fails,
    ' otherwise with the country of the symbol in use
    Protected msSymbol As String = ""
    ' Country code of the symbol
    Protected msCountry As String = ""
    ' Exchange code in which the symbol is traded
    Protected msExchange As String = ""

    ' Type of symbol - this field further modifies the given symbol
    Protected mnSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeInvalid

    ' Indicates whether the given symbol has already been resolved (successfully or not)
    Protected mbSymbolResolved As Boolean

    ' Source of Properties
    Protected manPlotProperty() As GivenProperty


    ''' <summary>
    ''' Constructor
    ''' </summary>
	Public Sub New()

		Dim nIndex As Integer

		mbSignalsBased = False

		' ### Section "Display Settings" ###
		ReDim manLineColor(NumLines - 1)
		ReDim manLineWidth(NumLines - 1)
		ReDim manLineStyle(NumLines - 1)
		ReDim manPlotProperty(NumLines - 1)
        ' NumLines is still 0 while the base constructor runs, so these arrays are empty and this
        ' loop does not execute. InitializeDisplaySettings sizes them later.
        For nIndex = 0 To NumLines - 1
            manLineColor(nIndex) = ColorTranslator.ToWin32(LineColorDefault(nIndex))
            manLineStyle(nIndex) = LineStyleDefault(nIndex)
            manLineWidth(nIndex) = 1
            manPlotProperty(nIndex) = GivenProperty.None
        Next
    End Sub

	''' <summary>
	''' Leaves empty arrays rather than Nothing. LineName therefore indexes the empty array instead
	''' of generating names.
	''' </summary>
	Protected Sub ResetLines()

		' Number of Lines
		mnNumLines = 0
		' Line names (default: 1st Line, 2nd Line, 3rd Line..., e.g. DIF,  DEA)
		ReDim masLineName(-1)
		' Default colors of the lines
		ReDim manLineColorDefault(-1)
		' Default line style of the lines
		ReDim manLineStyleDefault(-1)
		' Default widths of the lines
		ReDim manLineWidthDefault(-1)

		' Current colors of the lines
		ReDim manLineColor(-1)
		' Current line style of the lines
		ReDim manLineStyle(-1)
		' Current widths of the lines
		ReDim manLineWidth(-1)

		' In/Out Plugin Compatibility
		ReDim manLineColorChanged(-1)
		ReDim manLineWidthChanged(-1)
		ReDim manLineStyleChanged(-1)


	End Sub

	''' <summary>
	''' With the flags cleared, the next InitializeParameters rebuilds display and optimisation
	''' ranges from defaults. Until then ParameterType reports Float and WarmupPeriod throws.
	''' </summary>
	Protected Sub ResetParameters()

		' ### Section "Parameter display settings" ###
		' Minimum Value (for display purposes)
		ReDim mafMinDisplayValue(-1)
		' Maximum Value (for display purposes)
		ReDim mafMaxDisplayValue(-1)
		' Count of valid settings for Enum parameters
		manEnumCount = Nothing
		' Array of value indices for Enum parameters
		ReDim manEnumValues(-1)
		' Array of value names for Enum parameters
		masEnumNames = Nothing

		' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
		' Indicator, if the pre-canned parameters were set (either successful or 
		' unsuccessful) and true if parameters are not needed (no parameters).
		mbParamDisplaySet = False
		' Number of parameters
		mnNumParameters = 0
		' Name of the parameters
		ReDim masParamName(-1)
		' Parameter types
		ReDim manParamType(-1)
		' Does the parameter have to take into account the unit setting
		ReDim mabParamUsesUnit(-1)
		' Current parameter values
		ReDim mafParamValue(-1)
		' Indicator, if the pre-canned parameters were set (either successful or 
		' unsuccessful) and true if parameters are not needed (no parameters). In 
		' addition the "Description" section has to be set first
		mbParamSet = False
		' Number of string parameters
		mnNumParametersString = 0
		' Array of parameter indices to the string parameters
		ReDim manParamIndexString(-1)
		' List containing the string values of the string parameters
		ReDim masParamValueString(-1)
		' Fixed list containing the string values of the string parameters
		ReDim masParamFixValueString(-1)
		' Indicator, if the parameter display strings were set
		mbParamStringSet = False
		' Minimum values used for optimization purposes
		ReDim mafParamMinValue(-1)
		' Maximum value used for optimization purposes
		ReDim mafParamMaxValue(-1)
		' Increment value used for optimization purposes
		ReDim mafParamIncValue(-1)
		' Fixed values, to define restart values for the optimization runs
		ReDim mafParamFixValue(-1)
		' Suggested parameter settings determined by the previous optimization
		ReDim mafParamOptimize(-1)
		' Is the parameter selected for optimization
		ReDim mabParamOptimized(-1)
		' Indicator, if the optimization settings were set (either successful or 
		' unsuccessful). In addition the "Parameters" section has to be set first
		mbParamOptimizationSet = False
	End Sub

    ''' <summary>
    ''' Dispose
    ''' </summary>
	Public Overridable Sub Dispose() Implements IDisposable.Dispose

    End Sub

    ''' <summary>
    ''' Plottable Compare
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

		Dim nIndex As Integer
        Dim oPlottable1 As CPlottableBase
        Dim oPlottable2 As CPlottableBase

		' Either argument being Nothing or of another type ends in an exception.
		If Not (TypeOf (x) Is CPlottableBase) Or Not (TypeOf (y) Is CPlottableBase) Then
			Throw New System.ArgumentException("Invalid object type (!=CPlottableBase).", x.ToString & "; " & y.ToString)
		End If

        oPlottable1 = CType(x, CPlottableBase)
        oPlottable2 = CType(y, CPlottableBase)

		' Ordering keys in priority: plot type, name, parameter count, line count, each parameter
		' in turn, heatmap flag, symbol, then heatmap settings or line appearance.
		If oPlottable1.PlotType <> oPlottable2.PlotType Then
			Return oPlottable1.PlotType - oPlottable2.PlotType
		End If
		If String.Compare(oPlottable1.Name, oPlottable2.Name) <> 0 Then
			Return String.Compare(oPlottable1.Name, oPlottable2.Name)
		End If
		If oPlottable1.NumParameters <> oPlottable2.NumParameters Then
			Return oPlottable1.NumParameters - oPlottable2.NumParameters
		End If
		If oPlottable1.NumLines <> oPlottable2.NumLines Then
			Return oPlottable1.NumLines - oPlottable2.NumLines
		End If
		' Parameter counts are equal by this point, so indexing both plottables with the same
		' index is in range.
		For nIndex = 0 To oPlottable1.NumParameters - 1
			If oPlottable1.ParameterType(nIndex) <> oPlottable2.ParameterType(nIndex) Then
				Return oPlottable1.ParameterType(nIndex) - oPlottable2.ParameterType(nIndex)
			End If
			Select Case oPlottable1.ParameterType(nIndex)
				Case enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypePeriod
					' The heatmap parameter is swept over a range, so its single current value
					' does not identify the plot.
					If (Not oPlottable1.Heatmap) OrElse (nIndex <> oPlottable1.HeatmapParameterIndex) Then '-- don't compare this parameter if using Heatmap
						If oPlottable1.ParameterValue(nIndex) > oPlottable2.ParameterValue(nIndex) Then
							Return 1
						ElseIf oPlottable1.ParameterValue(nIndex) < oPlottable2.ParameterValue(nIndex) Then
							Return -1
						End If
					End If

				Case enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypePlot
					If oPlottable1.ParameterValue(nIndex) > oPlottable2.ParameterValue(nIndex) Then
						Return 1
					ElseIf oPlottable1.ParameterValue(nIndex) < oPlottable2.ParameterValue(nIndex) Then
						Return -1
					End If

				Case enuParamType.enuParamTypeString
					If String.Compare(oPlottable1.ParameterValueString(nIndex), oPlottable2.ParameterValueString(nIndex)) <> 0 Then
						Return String.Compare(oPlottable1.ParameterValueString(nIndex), oPlottable2.ParameterValueString(nIndex))
					End If
			End Select
		Next

        If oPlottable1.Heatmap <> oPlottable2.Heatmap Then Return -1  '=== IMPORTANT ===  If I want to create a heatmap, always create it and DO NOT use an existing plot
        If String.Compare(oPlottable1.Symbol, oPlottable2.Symbol) <> 0 Then
            Return String.Compare(oPlottable1.Symbol, oPlottable2.Symbol)
        End If

        ' Heatmaps compare the sweep settings and heatmap colours. Plain plots compare each line's
        ' colour, style and width.
        If oPlottable1.Heatmap Then
            If oPlottable1.HeatmapParameterIndex > oPlottable2.HeatmapParameterIndex Then
                Return 1
            ElseIf oPlottable1.HeatmapParameterIndex < oPlottable2.HeatmapParameterIndex Then
                Return -1
            End If
            If oPlottable1.HeatmapParameterMinimum > oPlottable2.HeatmapParameterMinimum Then
                Return 1
            ElseIf oPlottable1.HeatmapParameterMinimum < oPlottable2.HeatmapParameterMinimum Then
                Return -1
            End If
            If oPlottable1.HeatmapParameterMaximum > oPlottable2.HeatmapParameterMaximum Then
                Return 1
            ElseIf oPlottable1.HeatmapParameterMaximum < oPlottable2.HeatmapParameterMaximum Then
                Return -1
            End If
            If oPlottable1.HeatmapParameterIncrement > oPlottable2.HeatmapParameterIncrement Then
                Return 1
            ElseIf oPlottable1.HeatmapParameterIncrement < oPlottable2.HeatmapParameterIncrement Then
                Return -1
            End If
            ' ToArgb compares only the colour value. Color equality would also treat a named
            ' colour and the same ARGB as different.
            If oPlottable1.HeatmapLowColor.ToArgb <> oPlottable2.HeatmapLowColor.ToArgb Then
                If oPlottable1.HeatmapLowColor.ToArgb > oPlottable2.HeatmapLowColor.ToArgb Then
                    Return 1
                Else
                    Return -1
                End If
            End If
            If oPlottable1.HeatmapMiddleColor.ToArgb <> oPlottable2.HeatmapMiddleColor.ToArgb Then
                If oPlottable1.HeatmapMiddleColor.ToArgb > oPlottable2.HeatmapMiddleColor.ToArgb Then
                    Return 1
                Else
                    Return -1
                End If
            End If
            If oPlottable1.HeatmapHighColor.ToArgb <> oPlottable2.HeatmapHighColor.ToArgb Then
                If oPlottable1.HeatmapHighColor.ToArgb > oPlottable2.HeatmapHighColor.ToArgb Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        Else
            ' Line counts are equal by this point, so both plottables have every index.
            For nIndex = 0 To oPlottable1.NumLines - 1
                ' LineColor comes from Win32 values, so alpha is always 255 and ARGB ordering
                ' follows RGB.
                If oPlottable1.LineColor(nIndex).ToArgb <> oPlottable2.LineColor(nIndex).ToArgb Then
                    If oPlottable1.LineColor(nIndex).ToArgb > oPlottable2.LineColor(nIndex).ToArgb Then
                        Return 1
                    Else
                        Return -1
                    End If
                End If
                If oPlottable1.LineStyle(nIndex) <> oPlottable2.LineStyle(nIndex) Then
                    Return oPlottable1.LineStyle(nIndex) - oPlottable2.LineStyle(nIndex)
                End If
                If oPlottable1.LineWidth(nIndex) <> oPlottable2.LineWidth(nIndex) Then
                    Return oPlottable1.LineWidth(nIndex) - oPlottable2.LineWidth(nIndex)
                End If
            Next
        End If
        ' 0 means no compared attribute differs. Description, country, exchange and the Changed
        ' line arrays take no part.
        Return 0

    End Function

    Protected Sub MakeProperietary()
        mbProprietary = True
    End Sub

    Public Function WarmupPeriod1(ByRef afMaxParam() As Single) As Integer Implements INSPlottable.WarmupPeriod

        ' Routes the interface call to the overridable method so subclass overrides apply.
        Return WarmupPeriod(afMaxParam)

    End Function

    ''' <summary>
    ''' Proceed comparison
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

		' Me is always the left operand, so obj must be a CPlottableBase.
		Return Compare(Me, obj)

	End Function


	' ########################################################################################################################
	' ### Section "Description" ###
	' ========================================================================================================================
    ''' <summary>
    ''' Initial description
    ''' </summary>
    ''' <param name="nLibraryId">Identifier of the library</param>
    ''' <param name="sName">of the plottable </param>
    ''' <param name="sShortName">Short name appearing in the headline of the window</param>
    ''' <param name="sDescription">Description (tooltips) </param>
    ''' <remarks></remarks>
	Protected Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)

		' ### Section "Description" ###
        mnLibraryId = nLibraryId
        msName = sName
        msShortName = sShortName
        msDescription = sDescription
        ' Summary is cleared whenever the description is initialised.
        msSummary = ""
        ' Indicate successful initialization of the Description elements
        mbDescriptionSet = True

	End Sub
    ''' <summary>
    ''' Initial description
    ''' </summary>
    ''' <param name="sName">Name of the plottable </param>
    ''' <param name="sShortName">Short name appearing in the headline of the window</param>
    ''' <param name="sDescription">Description (tooltips) </param>
    ''' <remarks></remarks>
	Protected Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)


		' Library id 0 is used when none is given.
		InitializeDescription(0, sName, sShortName, sDescription)

    End Sub

    ''' <summary>
    ''' Initial description
    ''' </summary>
    ''' <param name="sName">Name of the plottable </param>
    ''' <param name="sShortName">Short name appearing in the headline of the window</param>
    ''' <param name="sDescription">Description (tooltips) </param>
    ''' <param name="sAbbreviation">Abbreviation (tooltips) </param>
    ''' <remarks></remarks>
    Protected Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal sAbbreviation As String)


        InitializeDescription(0, sName, sShortName, sDescription)

        ' Set after the shared overload, so that overload does not touch the abbreviation.
        msAbbreviation = sAbbreviation

    End Sub


	Protected Sub InitializeMenuCategory(ByVal sMenuCategory As String)

		' ### Section "Description" ###
		msMenuCategory = sMenuCategory

	End Sub

	' ### Section "Display settings" ###
    ''' <summary>
    ''' Initialize display settings
    ''' </summary>
    ''' <param name="nNumLines">Number of lines</param>
    ''' <param name="asLineName">Line names (e.g. DIF, DEA...)</param>
    ''' <param name="anLineColorDefault">Line color</param>
    ''' <param name="anLineStyleDefault">Line style</param>
    ''' <param name="anLineWidthDefault">Line width </param>
    ''' <param name="oDescriptiveImage">Descriptive image of a plottable</param>
    ''' <remarks></remarks>
	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String _
											, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short _
											, ByVal oDescriptiveImage As Image)

		Dim nIndex As Integer

		' Number of Lines
		mnNumLines = nNumLines
		' Line names (default: 1st Line, 2nd Line, 3rd Line..., e.g. DIF,  DEA)
		masLineName = asLineName
		' Reset all line arrays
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

		For nIndex = 0 To mnNumLines - 1
			' Default line style of the lines
			If Not anLineStyleDefault Is Nothing Then
				' Any non-Nothing default array must hold at least nNumLines entries. A Nothing
				' array falls back to the default for every line.
				manLineStyleDefault(nIndex) = anLineStyleDefault(nIndex)
			Else
				manLineStyleDefault(nIndex) = enuLineStyle.enuLineStyleFirst
			End If
            ' Default widths of the lines
            If Not anLineWidthDefault Is Nothing Then
                manLineWidthDefault(nIndex) = anLineWidthDefault(nIndex)
            Else
                manLineWidthDefault(nIndex) = 1
            End If
            ' Default colors of the lines
			If Not anLineColorDefault Is Nothing Then
                ' Colours are stored as Win32 values, so alpha is dropped and reads come back
                ' opaque.
                manLineColorDefault(nIndex) = ColorTranslator.ToWin32(anLineColorDefault(nIndex))
			Else
				' Without supplied colours, lines cycle red, green, blue, purple. Line index 4 is
				' red again.
				Select Case (nIndex Mod 4)
					Case 0
                        manLineColorDefault(nIndex) = ColorTranslator.ToWin32(Color.Red)
					Case 1
                        manLineColorDefault(nIndex) = ColorTranslator.ToWin32(Color.Green)
					Case 2
                        manLineColorDefault(nIndex) = ColorTranslator.ToWin32(Color.Blue)
					Case 3
                        manLineColorDefault(nIndex) = ColorTranslator.ToWin32(Color.Purple)
				End Select
			End If
			manLineColor(nIndex) = manLineColorDefault(nIndex)
			manLineStyle(nIndex) = manLineStyleDefault(nIndex)
            manLineWidth(nIndex) = manLineWidthDefault(nIndex)
            manPlotProperty(nIndex) = GivenProperty.None

			' The Changed arrays start equal to the defaults, independent of the current values.
			manLineColorChanged(nIndex) = manLineColorDefault(nIndex)
			manLineStyleChanged(nIndex) = manLineStyleDefault(nIndex)
            manLineWidthChanged(nIndex) = manLineWidthDefault(nIndex)
		Next

        moDescriptiveImage = oDescriptiveImage

		' Indicate successful initialization of the DisplaySettings
		mbDisplaySettingsSet = True

	End Sub

	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String _
											, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short)

		InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, Nothing)

	End Sub

	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color)

		InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, Nothing, Nothing, Nothing)

	End Sub

	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String)

		InitializeDisplaySettings(nNumLines, asLineName, Nothing, Nothing, Nothing, Nothing)

	End Sub

	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer)

		InitializeDisplaySettings(nNumLines, Nothing, Nothing, Nothing, Nothing, Nothing)

	End Sub

	Protected Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal anLineColorDefault() As Color)

		InitializeDisplaySettings(nNumLines, Nothing, anLineColorDefault, Nothing, Nothing, Nothing)

	End Sub

	' ### Section "Parameter display settings" ###
	Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single _
			, ByVal abParamUsesUnit() As Boolean, ByVal anEnumCount() As Integer _
			, ByVal anEnumValues()() As Integer, ByVal asEnumNames()() As String)

		' ### Section "Parameter display settings" ###
		' Minimum Value (for display purposes)
		mafMinDisplayValue = afMinDisplayValue
		' Maximum Value (for display purposes)
		mafMaxDisplayValue = afMaxDisplayValue
		' Does the parameter have to take into account the unit setting
		mabParamUsesUnit = abParamUsesUnit
		' Count of valid settings for Enum parameters
		manEnumCount = anEnumCount
		' Array of value indices for Enum parameters
		manEnumValues = anEnumValues
		' Array of value names for Enum parameters
		masEnumNames = asEnumNames

		' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
		' Reset min-max-inc values
		If Not mbParamOptimizationSet Then
			' Resize Arrays
			ReDim mafParamIncValue(mnNumParameters - 1)
			ReDim mabParamOptimized(mnNumParameters - 1)
			ReDim mafParamOptimize(mnNumParameters - 1)
			' Optimisation ranges start as copies of the display ranges, so later edits to one do
			' not touch the other. The display arrays themselves are kept by reference.
			ReDim mafParamMinValue(afMinDisplayValue.Length - 1)
			ReDim mafParamMaxValue(afMaxDisplayValue.Length - 1)

			Array.Copy(afMinDisplayValue, mafParamMinValue, afMinDisplayValue.Length)
			Array.Copy(afMaxDisplayValue, mafParamMaxValue, afMaxDisplayValue.Length)

			Dim nIndex As Integer
			' Relies on manParamType covering mnNumParameters entries, so InitializeParameters has
			' to run before this method. String parameters get no range.
			For nIndex = 0 To mnNumParameters - 1
				If (manParamType Is Nothing) OrElse (manParamType(nIndex) <> enuParamType.enuParamTypeString) Then
					mafParamIncValue(nIndex) = 1
					mabParamOptimized(nIndex) = False
				End If
			Next
		End If

		' Remember successful parameter display initialization
		mbParamDisplaySet = True

	End Sub

	Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single _
			, ByVal abParamUsesUnit() As Boolean)

		InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, Nothing, Nothing, Nothing)

	End Sub

	Protected Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single)

		InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, Nothing, Nothing, Nothing, Nothing)

    End Sub

    ' Set display value for one parameter
    Protected Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, ByVal fMinDisplayValue As Single, ByVal fMaxDisplayValue As Single)
        ' Grows both display arrays so that nParamID fits. Both must already exist, for example
        ' from InitializeParameters or ResetParameters.
        If (nParamID >= mafMinDisplayValue.Length) OrElse (nParamID >= mafMaxDisplayValue.Length) Then
            ReDim Preserve mafMinDisplayValue(nParamID)
            ReDim Preserve mafMaxDisplayValue(nParamID)
        End If
        mafMinDisplayValue(nParamID) = fMinDisplayValue
        mafMaxDisplayValue(nParamID) = fMaxDisplayValue

        ' Reapplying the whole set also resets every increment to 1 and every optimised flag to
        ' False while optimisation is not yet set.
        InitializeParameterDisplaySettings(mafMinDisplayValue, mafMaxDisplayValue, mabParamUsesUnit, manEnumCount, manEnumValues, masEnumNames)
    End Sub


	' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
	Protected Sub InitializeParameters(ByVal nParamID As Integer, ByVal sParamName As String, ByVal nParamType As enuParamType, ByVal fParamFixValue As Single)

		' Are already parameters set ?
		If nParamID >= mnNumParameters Then
			' Add the new parameter

			' Number of parameters
			mnNumParameters = nParamID + 1
			' Name of the parameters
			ReDim Preserve masParamName(mnNumParameters - 1)
			' Parameter types
			ReDim Preserve manParamType(mnNumParameters - 1)
			' Fixed values, to define restart values for the optimization runs
			ReDim Preserve mafParamFixValue(mnNumParameters - 1)
			' Current parameter values
			ReDim Preserve mafParamValue(mnNumParameters - 1)
		End If
		' Initialize the (new) parameter
		masParamName(nParamID) = sParamName
		manParamType(nParamID) = nParamType
		mafParamFixValue(nParamID) = fParamFixValue
		mafParamValue(nParamID) = fParamFixValue

		' Re-running the full overload rebuilds mafParamValue, so each time one parameter is added
		' or redefined, every non-string parameter's current value returns to its fixed value.
		' Indices that are skipped (defining 3 when only 0 exists) keep no name and a zero type.
		InitializeParameters(mnNumParameters, masParamName, manParamType, mafParamFixValue)

	End Sub

	Protected Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As enuParamType, ByVal afParamFixValue() As Single)

		Dim nIndex As Integer
		Dim afParamMinValue() As Single = Nothing
        Dim afParamMaxValue() As Single = Nothing
        Dim nOldCount As Integer
		Dim afParamIncValue() As Single = Nothing


		' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
		' Number of parameters
		mnNumParameters = nNumParameters
		' Name of the parameters
		masParamName = asParamName
		' Parameter types
		manParamType = anParamType
		' Fixed values, to define restart values for the optimization runs
		mafParamFixValue = afParamFixValue
		' Current parameter values
		ReDim mafParamValue(nNumParameters - 1)

		' Initialize current parameter values
		For nIndex = 0 To mnNumParameters - 1
			' A Nothing type array treats every parameter as numeric. String parameters keep 0 as
			' their numeric value.
			If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then mafParamValue(nIndex) = mafParamFixValue(nIndex)
		Next

		' Create the min/max/inc values
		InitializeMinMaxIncArray(anParamType, afParamMinValue, afParamMaxValue, afParamIncValue)

		' Reset the display min-max values
		If Not mbParamDisplaySet Or Not mbParamOptimizationSet Then
			' Reset the display min-max values
			If Not mbParamDisplaySet Then
				' No display ranges supplied yet, so they take the generated defaults.
				ReDim mafMinDisplayValue(mnNumParameters - 1)
				ReDim mafMaxDisplayValue(mnNumParameters - 1)
				For nIndex = 0 To mnNumParameters - 1
					If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
						mafMinDisplayValue(nIndex) = afParamMinValue(nIndex)
						mafMaxDisplayValue(nIndex) = afParamMaxValue(nIndex)
					End If
				Next
			Else
				' Only the minimum array's length is checked. The two display arrays are always
				' resized together, so their lengths stay in step.
				If mafMinDisplayValue.Length <> mnNumParameters Then
					nOldCount = mafMinDisplayValue.Length
					ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
					ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
					If nOldCount < mnNumParameters Then
						For nIndex = nOldCount To mnNumParameters - 1
							If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
								mafMinDisplayValue(nIndex) = afParamMinValue(nIndex)
								mafMaxDisplayValue(nIndex) = afParamMaxValue(nIndex)
							End If
						Next
					End If

				End If
			End If
			' Optimisation not yet set: all optimisation arrays are rebuilt from defaults, losing
			' earlier min, max, increment and optimised flags.
			If Not mbParamOptimizationSet Then
				' Reset the optimization array
				ReDim mafParamIncValue(mnNumParameters - 1)
				ReDim mabParamOptimized(mnNumParameters - 1)
				ReDim mafParamOptimize(mnNumParameters - 1)
				ReDim mafParamMinValue(mnNumParameters - 1)
				ReDim mafParamMaxValue(mnNumParameters - 1)
				For nIndex = 0 To mnNumParameters - 1
					If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
						mafParamIncValue(nIndex) = afParamIncValue(nIndex)
						mabParamOptimized(nIndex) = False
						mafParamMinValue(nIndex) = afParamMinValue(nIndex)
						mafParamMaxValue(nIndex) = afParamMaxValue(nIndex)
					End If
				Next

			End If
		ElseIf mbParamDisplaySet AndAlso mbParamOptimizationSet Then
			' Resize the min-max-inc arrays, as necessary
			If mafMinDisplayValue.Length <> mnNumParameters Then
				' Both sections already set: supplied ranges are kept and only grown or cut. Only
				' newly added indices receive generated defaults.
				nOldCount = mafMinDisplayValue.Length
				ReDim Preserve mafMinDisplayValue(mnNumParameters - 1)
				ReDim Preserve mafMaxDisplayValue(mnNumParameters - 1)
				If nOldCount < mnNumParameters Then
					For nIndex = nOldCount To mnNumParameters - 1
						If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
							mafMinDisplayValue(nIndex) = afParamMinValue(nIndex)
							mafMaxDisplayValue(nIndex) = afParamMaxValue(nIndex)
						End If
					Next
				End If
			End If
			' The increment array's length stands for all five optimisation arrays, which are
			' always resized together.
			If mafParamIncValue.Length <> mnNumParameters Then
				nOldCount = mafParamIncValue.Length
				ReDim Preserve mafParamIncValue(mnNumParameters - 1)
				ReDim Preserve mabParamOptimized(mnNumParameters - 1)
				ReDim Preserve mafParamOptimize(mnNumParameters - 1)
				ReDim Preserve mafParamMinValue(mnNumParameters - 1)
				ReDim Preserve mafParamMaxValue(mnNumParameters - 1)
				If nOldCount < mnNumParameters Then
					For nIndex = nOldCount To mnNumParameters - 1
						If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
							mafParamIncValue(nIndex) = afParamIncValue(nIndex)
							mabParamOptimized(nIndex) = False
							mafParamMinValue(nIndex) = afParamMinValue(nIndex)
							mafParamMaxValue(nIndex) = afParamMaxValue(nIndex)
						End If
					Next
				End If
			End If
		End If


		' Remember successful parameter initialization
		mbParamSet = True

	End Sub

	''' <summary>
	''' Builds default optimisation ranges from each fixed value. Fix 0.5 gives 0..1 step 0.25. Fix
	''' 5 gives 1..50 step 10. Fix 14 gives 1..100 step 25. Fix 200 gives 1..400 step 100. Negative
	''' fixed values fall into the first band.
	''' </summary>
	Private Sub InitializeMinMaxIncArray(ByVal anParamType() As enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)

		Dim nIndex As Integer

		'   Default Convertion
        ReDim afMin(mnNumParameters - 1)
        ReDim afMax(mnNumParameters - 1)
        ReDim afInc(mnNumParameters - 1)

        For nIndex = 0 To mnNumParameters - 1
            If (anParamType Is Nothing) OrElse (anParamType(nIndex) <> enuParamType.enuParamTypeString) Then
                If mafParamFixValue(nIndex) < 1 Then
                    afMin(nIndex) = 0
                    afMax(nIndex) = 1
                    afInc(nIndex) = 0.25
                ElseIf mafParamFixValue(nIndex) < 10 Then
                    afMin(nIndex) = 1
                    afMax(nIndex) = 50
                    afInc(nIndex) = 10
                ElseIf mafParamFixValue(nIndex) < 100 Then
                    afMin(nIndex) = 1
                    afMax(nIndex) = 100
                    afInc(nIndex) = 25
                Else
                    afMin(nIndex) = 1
                    afMax(nIndex) = mafParamFixValue(nIndex) * 2
                    ' CInt rounds halves to even. Fix 101 gives max 202, and 202 / 4 = 50.5
                    ' becomes 50. Fix 150 gives max 300 and step 75.
                    afInc(nIndex) = CInt(afMax(nIndex) / 4)
                End If

            End If
        Next

	End Sub

   Protected Sub InitializeParametersString(ByVal nNumParametersString As Integer, ByVal anParamIndexString() As Integer, ByVal asParamFixValueString() As String)

        ' Number of string parameters
        mnNumParametersString = nNumParametersString
        ' Array of parameter indices to the string parameters
        manParamIndexString = anParamIndexString
        ' List containing the string values of the string parameters
        masParamValueString = If(asParamFixValueString Is Nothing, Nothing, CType(asParamFixValueString.Clone(), String()))
        ' Fixed list containing the string values of the string parameters
        masParamFixValueString = asParamFixValueString

        ' Remember successful parameter initialization
        mbParamStringSet = True

    End Sub


    ''' <summary>
    ''' Optimization existing parameter
    ''' </summary>
    ''' <param name="nParamID"></param>
    ''' <param name="fParamMinValue">Optimization inf limit</param>
    ''' <param name="fParamMaxValue">Optimization top limit</param>
    ''' <param name="fParamIncValue">Optimization step value</param>
    ''' <param name="bParamOptimized">Optimization yes/no flag</param>
    ''' <remarks>
    ''' Used only to initialize optimization settings on a parameter
    ''' This function should not be used to initialize value boundaries
    ''' </remarks>
    Protected Sub InitializeOptimization(ByVal nParamID As Integer, ByVal fParamMinValue As Single _
                                            , ByVal fParamMaxValue As Single, ByVal fParamIncValue As Single _
                                            , ByVal bParamOptimized As Boolean)


        ' Out-of-range ids are ignored, but the arrays are still reapplied below. The optimisation
        ' arrays must already exist, which InitializeParameters ensures.
        If nParamID < mnNumParameters Then

            mafParamMinValue(nParamID) = fParamMinValue
            mafParamMaxValue(nParamID) = fParamMaxValue
            mafParamIncValue(nParamID) = fParamIncValue
            mabParamOptimized(nParamID) = bParamOptimized

        End If

        ' Marks optimisation as set. From now on InitializeParameters only resizes these arrays,
        ' and InitializeParameterDisplaySettings no longer overwrites them.
        InitializeOptimization(mafParamMinValue, mafParamMaxValue, mafParamIncValue, mabParamOptimized)

    End Sub

    ''' <summary>
    ''' Without having anything equ param, optimization
    ''' Here we do that
    ''' </summary>
    ''' <param name="afParamMinValue">Table of optimization inf limit for all parameters</param>
    ''' <param name="afParamMaxValue">Table of optimization inf limit top limit for all parameters</param>
    ''' <param name="afParamIncValue">Table of optimization step for all parameters</param>
    ''' <param name="abParamOptimized">Table of optimization yes/no flag. List all parameters that could be optimized</param>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Protected Sub InitializeOptimization(ByVal afParamMinValue() As Single _
                                            , ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single _
                                            , ByVal abParamOptimized() As Boolean)

        mafParamMinValue = afParamMinValue
        mafParamMaxValue = afParamMaxValue
        mafParamIncValue = afParamIncValue
        mabParamOptimized = abParamOptimized

        ' For no display Enforce directly in display 
        If Not mbParamDisplaySet Then
            ' With no display ranges supplied, the display arrays become the very same arrays as
            ' the optimisation ranges. Later writes through SetParameterMinValue or
            ' SetParameterMaxValue then move the display range too.
            mafMinDisplayValue = afParamMinValue
            mafMaxDisplayValue = afParamMaxValue
        End If

        ' Recreated without Preserve, so any suggested values from a previous optimisation are
        ' cleared on every call.
        ReDim mafParamOptimize(mnNumParameters - 1)
        mbParamOptimizationSet = True

    End Sub

	Public ReadOnly Property LibraryID() As Integer Implements INSPlottable.LibraryID
		Get
			' A bound library's values take precedence over the plottable's own.
			If moLibrary Is Nothing Then
				LibraryID = mnLibraryId
			Else
				LibraryID = moLibrary.LibraryID
			End If
		End Get
	End Property

	Public ReadOnly Property Proprietary() As Boolean Implements INSPlottable.Proprietary
		Get
			If moLibrary Is Nothing Then
				Proprietary = mbProprietary
			Else
				Proprietary = moLibrary.Proprietary
			End If
		End Get
	End Property

	Public ReadOnly Property Heatmap() As Boolean Implements INSPlottable.Heatmap
		Get
			Heatmap = mbHeatMap
		End Get
	End Property

    ''' <summary>
    ''' Menu category
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public ReadOnly Property MenuCategory() As String
		Get
			If moLibrary Is Nothing Then
				MenuCategory = msMenuCategory
			Else
				MenuCategory = moLibrary.MenuCategory
			End If
		End Get
	End Property

    ''' <summary>
    ''' Name of plottable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public ReadOnly Property Name() As String
		Get
			Name = msName
		End Get
	End Property

    ''' <summary>
    ''' Short name (for display purposes)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public ReadOnly Property ShortName() As String Implements INSPlottable.ShortName
		Get
			ShortName = msShortName
		End Get
	End Property

    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose1() Implements INSPlottable.Dispose

        ' Routes the interface Dispose to the overridable one so subclass cleanup runs.
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Abbreviation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Abbreviation() As String Implements INSPlottable.Abbreviation
		Get
			Abbreviation = msAbbreviation
		End Get
	End Property

    ''' <summary>
    ''' Short Name of plottable with parameters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShortNameParam() As String Implements INSPlottable.ShortNameParam
        Get
            Dim sText As String
            Dim nIndex As Integer

            sText = msShortName
            ' A Nothing or empty short name is returned unchanged, without a parameter list.
            If Not sText Is Nothing Then
                If sText.Length > 0 Then
                    If mnNumParameters > 0 Then
                        sText = sText & " ("
                        For nIndex = 0 To mnNumParameters - 1

                            ' The swept parameter shows its range, e.g. "6 to 50", instead of its
                            ' current value.
                            If (mbHeatMap AndAlso (nIndex = mnHeatmapParameterIndex)) Then
                                sText &= mfHeatmapParameterMinimum & " to " & mfHeatmapParameterMaximum
                            Else
                                sText = sText & GetParamValue(nIndex)
                            End If
                            ' Two parameters 14 and 3 give "ShortName (14, 3)".
                            If nIndex < mnNumParameters - 1 Then sText = sText & ", " 'add only comma between Parameters
                        Next
                        sText = sText & ")"
                    End If
                End If
            End If

            ShortNameParam = sText

        End Get
    End Property

    ''' <summary>
    ''' Retrieve parameter value
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <returns>Its value</returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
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

	Public Overridable ReadOnly Property Summary() As String Implements INSPlottable.Summary
		Get
			Summary = msSummary
		End Get
	End Property

	Public ReadOnly Property Description() As String Implements INSPlottable.Description
		Get
			Description = msDescription
		End Get
	End Property


	Public Property Enabled() As Boolean Implements INSPlottable.Enabled
		Get
			Enabled = mbEnabled
		End Get
		Set(ByVal Value As Boolean)

			mbEnabled = Value

		End Set
	End Property

	Public Property Parent() As CSystemPlotBase Implements INSPlottable.Parent
		Get
			Parent = moParent
		End Get
		Set(ByVal oSystemPlot As CSystemPlotBase)

			moParent = oSystemPlot

		End Set
	End Property

	Public Property CrosshairValue() As Single Implements INSPlottable.CrosshairValue
		Get
			CrosshairValue = mfCrosshairValue
		End Get
		Set(ByVal Value As Single)
			mfCrosshairValue = Value
		End Set
	End Property

	Public Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements INSPlottable.SetSymbol
		msSymbol = sSymbol
		msCountry = sCountry
		msExchange = sExchange
		mnSymbolType = nSymbolType
		' Clearing the flag makes the next AdjustDP resolve the new symbol again.
		mbSymbolResolved = False
	End Sub

    ''' <summary>
    ''' Symbol 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Symbol() As String Implements INSPlottable.Symbol
		Get
			Symbol = msSymbol
		End Get
	End Property

	' Country
    ReadOnly Property Country() As String Implements INSPlottable.Country
		Get
			Country = msCountry
		End Get
	End Property

	' Exchange
    ReadOnly Property Exchange() As String Implements INSPlottable.Exchange
		Get
			Exchange = msExchange
		End Get
	End Property

	' Symbol - Type
    ReadOnly Property SymbolType() As enuSymbolType Implements INSPlottable.SymbolType
		Get
			SymbolType = mnSymbolType
		End Get
	End Property

	Public Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean

		Dim oTempDP As CNSDPBase = Nothing

		' No symbol bound: the plottable works on whatever provider it is given.
		If (msSymbol.Length = 0) Then
			Return True
		End If
		If Not mbSymbolResolved Then
			' First use after SetSymbol looks the symbol up by name only, passing empty country
			' and exchange and an invalid type, with the incoming provider's periodicity and
			' compression. On Nothing the flag stays False, so the next call tries again.
			oTempDP = oDP.GetDPEx(msSymbol, "", "", enuSymbolType.enuSymbolTypeInvalid, oDP.Periodicity, oDP.Compression)
            If oTempDP Is Nothing Then
                Return False
            Else
                ' Caches the resolved identity so later calls skip the name-only lookup.
                msCountry = oTempDP.Country
                msExchange = oTempDP.Exchange
                mnSymbolType = oTempDP.SymbolType
                mbSymbolResolved = True
            End If
        End If
        ' And does not short-circuit, so all four comparisons always run. Symbol, country and
        ' exchange are compared without regard to case.
        If String.Compare(oDP.Symbol, msSymbol, True) = 0 And String.Compare(oDP.Country, msCountry, True) = 0 And String.Compare(oDP.Exchange, msExchange, True) = 0 And oDP.SymbolType = mnSymbolType Then
            Return True
        Else
            ' Reuses the provider fetched during resolution on this call. Otherwise it fetches one
            ' with the full cached identity.
            If oTempDP Is Nothing Then
                oTempDP = oDP.GetDPEx(msSymbol, msCountry, msExchange, mnSymbolType, oDP.Periodicity, oDP.Compression)
                If oTempDP Is Nothing Then
                    Return False
                End If
            End If
            ' Replaces the caller's provider through ByRef. True means oDP now matches this
            ' plottable's symbol.
            oDP = oTempDP
            Return True
        End If
    End Function

    ' ### section "Display Settings" ###
    ''' <summary>
    ''' Plottable lines
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Default Public Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            ' As the default property, oPlottable(n) reads this Win32 colour.
            LineColorChanged = manLineColorChanged(nIndex)
        End Get
        Set(ByVal Value As Integer)
            manLineColorChanged(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Line width changed
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Line width</value>
    ''' <returns>Line width</returns>
    ''' <remarks></remarks>
    Public Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            LineWidthChanged = manLineWidthChanged(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            manLineWidthChanged(nIndex) = nWidth
        End Set
    End Property

    ''' <summary>
    ''' Line style changed
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Line style</value>
    ''' <returns>Line style</returns>
    ''' <remarks></remarks>
    Public Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            LineStyleChanged = manLineStyleChanged(nIndex)
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyleChanged(nIndex) = nStyle
        End Set
    End Property

    ''' <summary>
    ''' Number of lines in a plottable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumLines() As Integer Implements INSPlottable.NumLines
        Get
            NumLines = mnNumLines
        End Get
    End Property

    ''' <summary>
    ''' Name of line
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LineName(ByVal nIndex As Integer) As String Implements INSPlottable.LineName
        Get
            ' Generated names are used only when no name array exists. Index 9 and above give
            ' "9-th Line" and so on.
            If Not masLineName Is Nothing Then
                LineName = masLineName(nIndex)
            Else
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
        End Get
    End Property

    ''' <summary>
    ''' Plotline Dialog: renaming a line name should == a label change
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <remarks></remarks>
    Public WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            ' masLineName may be the caller's array from InitializeDisplaySettings. Writing within
            ' bounds changes that array, while growing it makes a separate copy.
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
    ''' Default color of line
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Color
        Get
            LineColorDefault = ColorTranslator.FromWin32(manLineColorDefault(nIndex))
        End Get
    End Property

    ''' <summary>
    ''' Default line style
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyleDefault
        Get
            LineStyleDefault = manLineStyleDefault(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Default line width
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidthDefault
        Get
            ' Setting line width always to 1
            LineWidthDefault = 1
        End Get
    End Property

    ''' <summary>
    ''' Color of a line
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Line color</value>
    ''' <returns>Line color</returns>
    ''' <remarks></remarks>
    Public Property LineColor(ByVal nIndex As Integer) As Color
        Get
            LineColor = ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal nColor As Color)
            ' Stored as a Win32 colour, so a translucent colour set here reads back fully opaque.
            manLineColor(nIndex) = ColorTranslator.ToWin32(nColor)
        End Set
    End Property

    Public Property LineProperty(ByVal nIndex As Integer) As GivenProperty
        Get
            LineProperty = manPlotProperty(nIndex)
        End Get
        Set(ByVal nProperty As GivenProperty)

            manPlotProperty(nIndex) = nProperty

        End Set
    End Property

    ''' <summary>
    ''' Line style
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Line style</value>
    ''' <returns>Line style</returns>
    ''' <remarks></remarks>
    Public Property LineStyle(ByVal nIndex As Integer) As enuLineStyle Implements INSPlottable.LineStyle
        Get
            LineStyle = manLineStyle(nIndex)
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nIndex) = nLineStyle
        End Set
    End Property

    ''' <summary>
    ''' Width of a line
    ''' </summary>
    ''' <param name="nIndex">Line index</param>
    ''' <value>Line width</value>
    ''' <returns>Line width</returns>
    ''' <remarks></remarks>
    Public Property LineWidth(ByVal nIndex As Integer) As Short Implements INSPlottable.LineWidth
        Get
            LineWidth = manLineWidth(nIndex)
        End Get
        Set(ByVal nLineWidth As Short)
            manLineWidth(nIndex) = nLineWidth
        End Set
    End Property

    ''' <summary>
    ''' Descriptive image of a plottable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DescriptiveImage() As Image
        Get
            DescriptiveImage = moDescriptiveImage
        End Get
    End Property

    ' Array of pointers to the colors that are displayed (for display purposes)
    Public ReadOnly Property ArrLineColor() As Integer()
        Get
            ArrLineColor = manLineColor
        End Get
    End Property

    ' Array of pointers to the width that are displayed (for display purposes)
    Public ReadOnly Property ArrLineStyle() As enuLineStyle()
        Get
            ArrLineStyle = manLineStyle
        End Get
    End Property

    ' Array of pointers to the widths that are displayed (for display purposes)
    Public ReadOnly Property ArrLineWidth() As Short()
        Get
            ArrLineWidth = manLineWidth
        End Get
    End Property

    ''' <summary>
    ''' Highlighted values of Enum parameters
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <param name="anValues">Array of value indices</param>
    ''' <param name="asNames">Array of value names</param>
    ''' <returns>Count of value indices/names</returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer

        ' Without enum settings this returns 0 and Nothing arrays. Returned arrays are the stored
        ' ones, not copies.
        If Not manEnumCount Is Nothing Then
            anValues = manEnumValues(nIndex)
            asNames = masEnumNames(nIndex)
            ParameterDisplayEnum = manEnumCount(nIndex)
        Else
            anValues = Nothing
            asNames = Nothing
            ParameterDisplayEnum = 0
        End If

    End Function

    Public Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer Implements INSPlottable.ParameterDisplayEnum

        Dim anEnumValues() As Integer = Nothing
        Dim asEnumNames() As String = Nothing
        ' Local variables bridge the ByRef arrays between the interface signature and
        ' ParameterDisplayEnum.
        Dim nCount As Integer = ParameterDisplayEnum(nIndex, anEnumValues, asEnumNames)
        anValues = anEnumValues
        asNames = asEnumNames
        Return nCount

    End Function

    ''' <summary>
    ''' Minimum display value
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMin
        Get
            ' Falls back to the optimisation minimum when no display range exists.
            If mafMinDisplayValue Is Nothing Then
                ParameterDisplayMin = ParameterMinValue(nIndex)
            Else
                ParameterDisplayMin = mafMinDisplayValue(nIndex)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Maximum display value
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterDisplayMax
        Get
            If mafMaxDisplayValue Is Nothing Then
                ParameterDisplayMax = ParameterMaxValue(nIndex)
            Else
                ParameterDisplayMax = mafMaxDisplayValue(nIndex)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Is the parameter affected by the unit setting
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterUsesUnit
        Get
            ' Parameters default to ignoring the unit setting when no flags were supplied.
            If mabParamUsesUnit Is Nothing Then
                ParameterUsesUnit = False
            Else
                ParameterUsesUnit = mabParamUsesUnit(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Should be overridden in the plottable itself. It returns true for the
    ''' default implementation. This method is called before a calculation
    ''' is done to test if the application is working with valid parameters.
    ''' </summary>
    ''' <param name="sErrorDescription">A string containing the error text. It only
    ''' works if the method returns an unequals to true.</param>
    ''' <returns>true if the current parameter set is valid, false if the parameters are invalid.
    ''' </returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean Implements INSPlottable.ValidParameters

        ValidParameters = True

    End Function

    ' ### Sections "Parameters", "Parameter settings string", "Optimization" ###
    ''' <summary>
    ''' Properties and Methods for Parameters
    ''' </summary>
    ''' <value>Inetegr</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            NumParameters = mnNumParameters
        End Get
        Set(ByVal Value As Integer)
            ' Changes only the count. Loops up to NumParameters - 1 then depend on the arrays
            ' being at least that long.
            mnNumParameters = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of parameters
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <value>Its name</value>
    ''' <returns>Its name</returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            ParameterName = masParamName(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Parameters types
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <value>Parameter type</value>
    ''' <returns>Parameter type</returns>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            ' Until InitializeParameters runs, every index reports Float without touching the type
            ' array.
            If Not mbParamSet Then
                ParameterType = enuParamType.enuParamTypeFloat
            Else
                ParameterType = manParamType(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fixed values, to define restart values for the optimization runs
    ''' </summary>
    ''' <param name="nIndex">The index of the parameter</param>
    ''' <param name="fValue">Its value</param>
    ''' <remarks></remarks>
    ''' <example></example>
    ''' <history></history>
    Public Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        ' Changes neither the current value nor the optimisation range derived from it.
        mafParamFixValue(nIndex) = fValue
    End Sub

    Public ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterFixedValue
        Get
            ParameterFixedValue = mafParamFixValue(nIndex)
        End Get
    End Property

    ' Array of pointers to the fixed values (for restarting the optimization run)
    Public ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            ArrayParameterFixedValue = mafParamFixValue
        End Get
    End Property

    Public Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterValue
        Get
            ParameterValue = mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ' Array of pointers to the acutal values
    Public Property ArrParameterValue() As Single()
        Get
            ArrParameterValue = mafParamValue
        End Get
        Set(ByVal afValue As Single())
            ' Copies into the existing array when lengths match, so references taken earlier from
            ' the getter see the new values.
            If mafParamValue.Length <> afValue.Length Then ReDim mafParamValue(afValue.Length - 1)
            Array.Copy(afValue, mafParamValue, afValue.Length)
        End Set
    End Property

    Public Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            ' Search the value index for the given enum value
            Dim nIndex2 As Integer
            For nIndex2 = 0 To manEnumCount(nIndex) - 1
                ' Matches the stored value against the listed value indices. It returns Nothing
                ' when none matches, which appends nothing to captions.
                If manEnumValues(nIndex)(nIndex2) = mafParamValue(nIndex) Then
                    ParameterValueEnum = masEnumNames(nIndex)(nIndex2)
                    Exit Property
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal sValue As String)
            ' Search the value index for the given enum value
            Dim nIndex2 As Integer
            ' A name not found in the list leaves the current value unchanged.
            For nIndex2 = 0 To manEnumCount(nIndex) - 1
                If masEnumNames(nIndex)(nIndex2) = sValue Then
                    mafParamValue(nIndex) = manEnumValues(nIndex)(nIndex2)
                    Exit For
                End If
            Next
        End Set
    End Property

    Public Property ParameterValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterValueString
        Get
            Dim nIndex2 As Integer
            For nIndex2 = 0 To mnNumParametersString - 1
                ' If nIndex is not among the string slots, the loop ends with nIndex2 equal to
                ' mnNumParametersString, one past the last slot. Slots map slot to parameter
                ' index: with manParamIndexString = {2, 4}, parameter 4 reads slot 1.
                If manParamIndexString(nIndex2) = nIndex Then Exit For
            Next
            ParameterValueString = masParamValueString(nIndex2)
        End Get
        Set(ByVal sValue As String)
            Dim nIndex2 As Integer
            For nIndex2 = 0 To mnNumParametersString - 1
                ' Same slot lookup as the getter, with the same one-past-the-end result when
                ' nIndex has no string slot.
                If manParamIndexString(nIndex2) = nIndex Then Exit For
            Next
            masParamValueString(nIndex2) = sValue
        End Set
    End Property

    Public ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterFixedValueString
        Get
            Dim nIndex2 As Integer
            For nIndex2 = 0 To mnNumParametersString - 1
                ' Same slot lookup as ParameterValueString.
                If manParamIndexString(nIndex2) = nIndex Then Exit For
            Next
            ParameterFixedValueString = masParamFixValueString(nIndex2)
        End Get
    End Property

    Public Function ParametersDescription() As String
        Dim nIndex As Integer
        Dim sDesc As String = ""
        ' Returns an empty string with no parameters, so callers can append it directly.
        If mnNumParameters = 0 Then Return ""
        For nIndex = 0 To mnNumParameters - 1
            Select Case manParamType(nIndex)
                Case enuParamType.enuParamTypeEnum
                    sDesc &= ParameterValueEnum(nIndex) & ", "
                Case enuParamType.enuParamTypeString
                    sDesc &= ParameterValueString(nIndex) & ", "
                Case Else
                    If mbHeatMap AndAlso mnHeatmapParameterIndex = nIndex Then
                        sDesc &= mfHeatmapParameterMinimum.ToString & " to " & mfHeatmapParameterMaximum.ToString & ", "
                    Else
                        sDesc &= mafParamValue(nIndex).ToString & ", "
                    End If
            End Select
        Next
        ' Drops the final ", ". Values 14 and 2.5 give " (14, 2.5)" with a leading space.
        sDesc = sDesc.Substring(0, sDesc.Length - 2)
        Return " (" & sDesc & ")"
    End Function

    ' HEATMAP Start
    Public Property HeatmapParameterIndex() As Integer Implements INSPlottable.HeatmapParameterIndex
        Get
            HeatmapParameterIndex = mnHeatmapParameterIndex
        End Get
        Set(ByVal nIndex As Integer)
            mnHeatmapParameterIndex = nIndex
        End Set
    End Property
    Public Property HeatmapParameterMinimum() As Single Implements INSPlottable.HeatmapParameterMinimum
        Get
            HeatmapParameterMinimum = mfHeatmapParameterMinimum
        End Get
        Set(ByVal fMin As Single)
            mfHeatmapParameterMinimum = fMin
        End Set
    End Property
    Public Property HeatmapParameterMaximum() As Single Implements INSPlottable.HeatmapParameterMaximum
        Get
            HeatmapParameterMaximum = mfHeatmapParameterMaximum
        End Get
        Set(ByVal fMax As Single)
            mfHeatmapParameterMaximum = fMax
        End Set
    End Property

    Public Property HeatmapParameterIncrement() As Single Implements INSPlottable.HeatmapParameterIncrement
        Get
            HeatmapParameterIncrement = mfHeatmapParameterIncrement
        End Get
        Set(ByVal fInc As Single)
            mfHeatmapParameterIncrement = fInc
        End Set
    End Property
    Public Property HeatmapLowColor() As Color Implements INSPlottable.HeatmapLowColor
        Get
            HeatmapLowColor = moHeatmapLowColor
        End Get
        Set(ByVal nColor As Color)
            moHeatmapLowColor = nColor
        End Set
    End Property

    Public Property HeatmapMiddleColor() As Color Implements INSPlottable.HeatmapMiddleColor
        Get
            HeatmapMiddleColor = moHeatmapMiddleColor
        End Get
        Set(ByVal nColor As Color)
            moHeatmapMiddleColor = nColor
        End Set
    End Property
    Public Property HeatmapHighColor() As Color Implements INSPlottable.HeatmapHighColor
        Get
            HeatmapHighColor = moHeatmapHighColor
        End Get
        Set(ByVal nColor As Color)
            moHeatmapHighColor = nColor
        End Set
    End Property
    ' HEATMAP Stop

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
            ParameterMinValue = mafParamMinValue(nIndex)
        End Get
    End Property
    ' Array of pointers to the minimum values (for optimization purposes)
    Public ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            ArrayParameterMinValue = mafParamMinValue
        End Get
    End Property

    Public ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterMaxValue
        Get
            ParameterMaxValue = mafParamMaxValue(nIndex)
        End Get
    End Property
    ' Array of pointers to the maximum values (for optimization purposes)
    Public ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            ArrayParameterMaxValue = mafParamMaxValue
        End Get
    End Property

    Public ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single Implements INSPlottable.ParameterIncrementValue
        Get
            ParameterIncrementValue = mafParamIncValue(nIndex)
        End Get
    End Property
    ' Array of pointers to the increment values (for optimization purposes)
    Public ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            ArrayParameterIncrementValue = mafParamIncValue
        End Get
    End Property

    Public Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            ParameterOptimizeValue = mafParamOptimize(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamOptimize(nIndex) = fValue
        End Set
    End Property
    ' Array of pointers to the optimizer values
    Public Property ArrayParameterOptimizeValue() As Single()
        Get
            ArrayParameterOptimizeValue = mafParamOptimize
        End Get
        Set(ByVal af() As Single)
            ' Stores the caller's array itself.
            mafParamOptimize = af
        End Set
    End Property

    Public ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean Implements INSPlottable.ParameterOptimized
        Get
            ParameterOptimized = mabParamOptimized(nIndex)
        End Get
    End Property
    Public ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            ArrayParameterOptimized = mabParamOptimized
        End Get
    End Property

    ''' <summary>
    ''' Warm up period must be specified in bar
    ''' Determines if the value of the warm up period has to be resolved via a parameter
    ''' </summary>
    ''' <param name="afMaxParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Dim nIndex As Integer
        Dim fMaxPeriod As Single

        ' Returns the maximum across all parameters that are a Period
        ' If there are NO parameters -> returns 0
        ' or they are NOT Period (Daily SuperTrend) -> returns 0
        ' or there is no Period -> returns 0
        If Not mbParamSet Then
            ' Parameter types are needed to find Period parameters. Call this only after
            ' InitializeParameters.
            Throw New ApplicationException("WarmupPeriod called without to set the parameters first.")
        End If

        ' afMaxParam must have at least NumParameters entries. Non-Period entries are ignored and
        ' the array is not changed.
        For nIndex = 0 To mnNumParameters - 1
            If manParamType(nIndex) = enuParamType.enuParamTypePeriod Then
                If afMaxParam(nIndex) > fMaxPeriod Then fMaxPeriod = afMaxParam(nIndex)
            End If
        Next

        ' The maximum starts at 0, so negative periods and plottables without Period parameters
        ' give 0. CInt rounds half to even: 20.5 gives 20 and 21.5 gives 22.
        WarmupPeriod = CInt(fMaxPeriod)

    End Function

    Public Overridable ReadOnly Property PlotType() As enuPlotType Implements INSPlottable.PlotType
        Get
            PlotType = mnPlotType
        End Get
    End Property

    ' RightClickGraph: This property just passes its value outside this class, but is not used
    ' inside the class.
    Public Property RightClickGraph() As Boolean
		Get
            RightClickGraph = mbRightClickGraph
		End Get
        Set(ByVal bValue As Boolean)
            mbRightClickGraph = bValue
		End Set
	End Property

	Public ReadOnly Property SupportsHeatmap() As Boolean Implements INSPlottable.SupportsHeatmap

		Get

			Dim nIndex As Integer

			For nIndex = 0 To mnNumParameters - 1
                ' Only numeric parameters can be swept. Boolean, Enum, Plot and String parameters
                ' do not qualify.
                If ParameterType(nIndex) = enuParamType.enuParamTypeFloat OrElse _
                ParameterType(nIndex) = enuParamType.enuParamTypeInteger OrElse _
                ParameterType(nIndex) = enuParamType.enuParamTypePeriod Then
                    Return True
                End If
			Next

			Return False

		End Get

	End Property

    ''' <summary>
    ''' For compatibility reason
    ''' </summary>
    ''' <param name="oPlottable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Public Function CompareTo1(ByVal oPlottable As INSPlottable) As Integer Implements INSPlottable.CompareTo

        ' oPlottable must be a CPlottableBase, or Compare throws.
        Return Compare(Me, oPlottable)

    End Function

	' ########################################################################################################################
	' ### Section CLibrary ###
	' ========================================================================================================================

	' Primary plottables use full Library object interface
	Public Property Library() As CLibraryBase
		Get

			Return moLibrary

		End Get
		Set(ByVal Value As CLibraryBase)

			moLibrary = Value

		End Set

    End Property

	' ########################################################################################################################
	' ### Section 2D plottables ###
	' ========================================================================================================================

	Public Property DisplayCaption() As Boolean
		Get

			DisplayCaption = mbDisplayCaption

		End Get
		Set(ByVal Value As Boolean)

			mbDisplayCaption = Value

		End Set
	End Property

	Public ReadOnly Property SignalsBased() As Boolean Implements INSPlottable.SignalsBased
		Get

			SignalsBased = mbSignalsBased

		End Get
	End Property

	Public Overridable ReadOnly Property Compiled() As Boolean
		Get

			Compiled = True

		End Get
	End Property


    Public Sub MakeHeatmap() Implements INSPlottable.MakeHeatmap

        mbHeatMap = True
        ' Sweeps parameter 0 from 6 to 50 in steps of 2, which is 23 values. This assumes the
        ' plottable has a parameter 0.
        mnHeatmapParameterIndex = 0
        mfHeatmapParameterMinimum = 6
        mfHeatmapParameterMaximum = 50
        mfHeatmapParameterIncrement = 2
        moHeatmapLowColor = Color.Red
        moHeatmapMiddleColor = Color.Yellow
        moHeatmapHighColor = Color.Green
    End Sub
End Class
