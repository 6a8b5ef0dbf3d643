' A WinForms user control that edits an EldeLin plottable's parameters, line colors, widths and
' styles, symbol and timeframe, and writes each user edit straight back into the plottable.
' Initialize stores the plottable and chart settings, then runs InitializeControls to create one
' label and one type-specific editor per shown parameter, SetControls to load current values, and
' ArrangeControls to position the frames and size the control; the later steps index arrays that
' the first one builds. The per-type control arrays are filled in parameter order and walked again
' in the same order with one counter per type, so every loop must skip the same non-editable
' CPatternBase parameters. Heatmap, MarketVision and fulcrum modes reuse the line-settings frame
' (line name list, color swatch, width, style) for different data. While values are loaded,
' mbSettingControls and removing and re-adding handlers keep programmatic changes from being
' treated as user edits that write back and raise events.
Imports EldeLin

<System.Runtime.InteropServices.Guid("EEFA82C2-CF9D-46FC-8F43-D0988839A435")> _
Partial Public Class ctlPlottableSettings

#Region "Events"
    ''' <summary>
    ''' Raised after a parameter value has been stored in the plottable and ValidParameters has
    ''' accepted the whole set; the argument is the index the handler passed to ParameterValue or
    ''' ParameterValueString.
    ''' </summary>
    Public Event ParamChanged(ByVal nParam As Integer)
    ''' <summary>
    ''' Raised after the color dialog is accepted and after width or style changes, for lines,
    ''' heatmap colors and fulcrum info alike.
    ''' </summary>
    Public Event DisplaySettingsChanged()
    ''' <summary>
    ''' Raised for a changed symbol and also by both higher-timeframe option handlers and by the
    ''' timeframe combo, so hosts reload on any of these.
    ''' </summary>
    Public Event SymbolChanged()
    Public Event TimeframeChanged()
#End Region

#Region "Local Vars"
    ''' <summary>
    ''' Top offset of the first row in a column; the same value is reused as the label height and,
    ''' in ArrangeControls, as the number of rows per column (a new column starts after every 15th
    ''' shown parameter).
    ''' </summary>
    Private Const mnTOP As Integer = 15
    ''' <summary>
    ''' Horizontal margin; added to a label's left position and to the reduced line-settings frame
    ''' height.
    ''' </summary>
    Private Const mnHMARGIN As Integer = 10
    Private Const mnVMARGIN As Integer = 5
    Private Const mnCONTROL_HEIGHT As Integer = 20
    ''' <summary>
    ''' 140 pixels, subtracted from the parameter frame width to give the editor width and from
    ''' nLeft to place labels: with nLeft 150 a label sits at 150 - 140 + 10 = 20.
    ''' </summary>
    Private Const mnCONTROL_WIDTH As Integer = 20 * 7
    Private Const mnTRACKBAR_HEIGHT As Integer = 20

    'local variable(s) to hold property value(s)
    Private moPlottable As EldeLin.CPlottableBase   'Param Strip object

    ''' <summary>
    ''' Kept from Initialize only so cmbTimeframe_SelectedIndexChanged can ask the data server
    ''' whether a chosen timeframe is available for this chart.
    ''' </summary>
    Private mnChartPeriodicity As EldeLin.enuPeriodicity
    Private mnChartCompression As Short
    'local variable(s) to hold property value(s)
    Private mcolAllIndicators As System.Collections.Generic.SortedList(Of String, EldeLin.CPlottableBase)

    ''' <summary>
    ''' Combo box item that pairs display text with a stored number; handlers read nValue back out
    ''' of the selected item instead of relying on its position.
    ''' </summary>
    Private Structure TypeListItem
        Public sName As String
        Public nValue As Integer
        Public Sub New(ByVal sName As String, ByVal nValue As Integer)
            Me.sName = sName
            Me.nValue = nValue
        End Sub
        ''' <summary>
        ''' ComboBox draws items through ToString, so only sName is visible in the list.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Structure

    'form controls
    Private maoName() As System.Windows.Forms.Label
    Private maoValueBoolean() As System.Windows.Forms.CheckBox
    Private maoValueRange() As System.Windows.Forms.HScrollBar
    Private maoRangeEdit() As System.Windows.Forms.TextBox
    ''' <summary>
    ''' One entry per numeric parameter, parallel to maoRangeEdit and maoValueRange; holds the
    ''' shown-parameter position (the count of editable parameters before it), which also indexes
    ''' maoName and maoValueRadio.
    ''' </summary>
    Private manRangeParam() As Integer
    Private maoValueString() As System.Windows.Forms.TextBox
    Private maoValueEnum() As System.Windows.Forms.ComboBox
    Private maoValueRadio() As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Set by a failed numeric check or ValidParameters call and cleared after the next successful
    ''' edit; HasErrors exposes it and nothing recomputes it.
    ''' </summary>
    Private mbHasErrors As Boolean
    ''' <summary>
    ''' Set only by InitializeFulcrum; from then on the line-settings handlers edit matFulcrumInfo
    ''' instead of moPlottable.
    ''' </summary>
    Private mbFulcrum As Boolean
    Private matFulcrumInfo() As EldeLin.CPlottableBase.TypeFulcrumPlotInfo
    ''' <summary>
    ''' True from the start of InitializeControls until the end of SetControls; the option button
    ''' and timeframe handlers return early while it is set.
    ''' </summary>
    Private mbSettingControls As Boolean
    ''' <summary>
    ''' Set only by the four-argument Initialize and never cleared; it hides the parameter frame,
    ''' skips loading parameter values, and always shows the symbol and higher-timeframe frames.
    ''' </summary>
    Dim mbQuick As Boolean
    ''' <summary>
    ''' Read only together with mbQuick, to choose the three-color layout of the line-settings
    ''' frame.
    ''' </summary>
    Dim mbMTVIsion As Boolean
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any Initialize overload, because all of them work on
    ''' designer-created frames and controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Replaces the designer captions with text from modLocalize.TL; the caption of lblMessage is
    ''' the same text ParamValue_Changed restores after a successful edit.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdChangeColor.Text = modLocalize.TL("C&hange...")
        Me.fraParameters.Text = modLocalize.TL("Parameters")
        Me.lblLineColor.Text = modLocalize.TL("C&olor:")
        Me.lblLineWidth.Text = modLocalize.TL("&Width:")
        Me.lblLineStyle.Text = modLocalize.TL("&Style:")
        Me.fraMessage.Text = modLocalize.TL("Message")
        Me.lblMessage.Text = modLocalize.TL("NONE")
    End Sub

#Region " Initialize methods "

    ''' <summary>
    ''' Quick setup: both flags are stored before delegating because InitializeControls, SetControls
    ''' and ArrangeControls read them; parameter editing is turned off while symbol and line styles
    ''' stay on, and no indicator list is passed.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As EldeLin.CPlottableBase, ByVal nChartPeriodicity As EldeLin.enuPeriodicity, ByVal nChartCompression As Short, ByVal bMTVision As Boolean)
        Dim nameOfMethodSeri As String = String.Empty
        Try

            mbQuick = True
            mbMTVIsion = bMTVision

            Initialize(oPlottable, nChartPeriodicity, nChartCompression, False, True, True, Nothing)

        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            ' Reached only when the When filter accepts the exception; anything it rejects
            ' continues to the caller. The log entry joins the managed stack trace with the text
            ' held in nameOfMethodSeri. Setup methods pass False as the last argument, event
            ' handlers pass True.
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
        End Try
    End Sub
    ''' <summary>
    ''' Full setup with parameters, symbol and line styles all allowed; mbQuick keeps its current
    ''' value, which is False on a new control.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As EldeLin.CPlottableBase, ByVal nChartPeriodicity As EldeLin.enuPeriodicity, ByVal nChartCompression As Short)
        Dim nameOfMethodSeri As String = String.Empty
        Try
            Initialize(oPlottable, nChartPeriodicity, nChartCompression, True, True, True, Nothing)
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
        End Try
    End Sub
    ''' <summary>
    ''' Main setup; the shorter overloads end here. The order of the three calls below is required:
    ''' InitializeControls creates the arrays and handlers, SetControls fills them, and
    ''' ArrangeControls positions what now exists.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As EldeLin.CPlottableBase, ByVal nChartPeriodicity As EldeLin.enuPeriodicity, ByVal nChartCompression As Short, ByVal bEditParameters As Boolean, ByVal bEditSymbol As Boolean, ByVal bEditLineStyles As Boolean, ByVal colAllIndicators As System.Collections.Generic.SortedList(Of String, EldeLin.CPlottableBase))
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' Stored first because InitializeControls, ArrangeControls and SetControls read
            ' moPlottable as well as their oPlottable argument; both must be the same object.
            moPlottable = oPlottable
            mnChartPeriodicity = nChartPeriodicity
            mnChartCompression = nChartCompression
            mcolAllIndicators = colAllIndicators

            ' Rebuilds every parameter control array from empty and leaves mbSettingControls True.
            InitializeControls(oPlottable)
            ' Loads values with change handlers suppressed and is the step that clears
            ' mbSettingControls, so the option and timeframe handlers stay silent until it ends.
            SetControls(oPlottable)

            ' Runs last because it sets the control's height from the frames and the rows it has
            ' just placed.
            ArrangeControls(oPlottable, bEditParameters, bEditSymbol, bEditLineStyles)
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the place of oControl, the hidden label the host form lays out for it, as
    ''' ctlCmbPC.SetControlSize does.
    ''' </summary>
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        ' Parent is copied first so this control joins oControl's container and the copied
        ' Location is read in the same coordinates; oControl itself is left as it is.
        Parent = oControl.Parent
        Anchor = oControl.Anchor
        Size = oControl.Size
        Location = oControl.Location
        Dock = oControl.Dock
    End Sub

    ''' <summary>
    ''' Alternative to Initialize for fulcrum plot info: only the line-settings frame is shown, and
    ''' color, width and style edits are written into the elements of the array passed in, so the
    ''' caller sees them through the same array. The array must hold at least one element, since
    ''' element 0 seeds the controls.
    ''' </summary>
    Public Sub InitializeFulcrum(ByVal atFulcrumInfo() As EldeLin.CPlottableBase.TypeFulcrumPlotInfo)
        Dim nameOfMethodSeri As String = String.Empty
        Try
            mbFulcrum = True
            matFulcrumInfo = atFulcrumInfo

            lblLineStyle.Visible = True
            cmbLineStyle.Visible = True
            With Me.cmbLineStyle
                .Sorted = False
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                ' Styles are added unsorted as values 0 to 4, so a list index equals the style
                ' number; SelectedIndex is set straight from nStyle and stored straight back in
                ' cmbLineStyle_SelectedIndexChanged.
                .Items.Add(New TypeListItem("Solid", 0))
                .Items.Add(New TypeListItem("Dash", 1))
                .Items.Add(New TypeListItem("Dot", 2))
                .Items.Add(New TypeListItem("Dash-Dot", 3))
                .Items.Add(New TypeListItem("Dash-Dot-Dot", 4))
            End With
            With Me.cmbLineName
                .Sorted = False
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            End With
            ' NumericUpDown throws when Value is set outside this range, so every nWidth given to
            ' it must lie from 1 to 10.
            Me.udLineWidth.Minimum = 1
            Me.udLineWidth.Maximum = 10


            Dim i As Integer
            For i = 0 To atFulcrumInfo.Length - 1
                Me.cmbLineName.Items.Add(atFulcrumInfo(i).sName)
            Next
            Me.udLineWidth.Value = atFulcrumInfo(0).nWidth
            ' nColor holds a Win32 color value, converted here and converted back with ToWin32 in
            ' cmdChangeColor_Click.
            Me.lblPickedColor.BackColor = System.Drawing.ColorTranslator.FromWin32(atFulcrumInfo(0).nColor)
            Me.cmbLineStyle.SelectedIndex = atFulcrumInfo(0).nStyle
            ' Set before the handlers below are attached, so loading element 0 does not write it
            ' back or raise DisplaySettingsChanged.
            cmbLineName.SelectedIndex = 0

            ' Attached by AddHandler, not Handles; each call attaches one more subscription.
            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            AddHandler Me.cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            AddHandler Me.udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged

            Dim nWidth As Integer = Me.fraParameters.Width - mnCONTROL_WIDTH - (20)
            Dim nY As Integer = 20

            ' Collapsing the heatmap and parameter frames to zero height keeps them from taking
            ' space above the line settings.
            Me.fraHeatmap.Visible = False
            Me.fraHeatmap.Height = 0

            Me.fraParameters.Visible = False
            Me.fraParameters.Height = 0
            nY = mnTOP

            Me.fraLineSettings.Visible = True
            Me.fraLineSettings.Top = 5

            Me.fraSymbol.Visible = False
            Me.fraMessage.Visible = False

            ' With mnTOP 15 and a line-settings frame 100 high, the control becomes 115 high.
            Me.Height = nY + Me.fraLineSettings.Height
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the stored plottable from oClone when one is given, otherwise from its own fixed and
    ''' default values, then reloads the controls. Initialize must have run first. oClone must have
    ''' at least as many parameters and lines as moPlottable.
    ''' </summary>
    Public Sub RestoreDefaultValues(ByVal oClone As EldeLin.CPlottableBase)
        Dim nameOfMethodSeri As String = String.Empty
        Try
            Dim nIndex As Integer

            For nIndex = 0 To moPlottable.NumParameters - 1
                ' String parameters use the string accessors and all other types the numeric ones,
                ' matching how ParamValue_Changed stores them.
                If moPlottable.ParameterType(nIndex) = EldeLin.enuParamType.enuParamTypeString Then
                    If oClone IsNot Nothing Then
                        moPlottable.ParameterValueString(nIndex) = oClone.ParameterValueString(nIndex)
                    Else
                        moPlottable.ParameterValueString(nIndex) = moPlottable.ParameterFixedValueString(nIndex)
                    End If
                Else
                    If oClone IsNot Nothing Then
                        moPlottable.ParameterValue(nIndex) = oClone.ParameterValue(nIndex)
                    Else
                        moPlottable.ParameterValue(nIndex) = moPlottable.ParameterFixedValue(nIndex)
                    End If
                End If
            Next
            ' Heatmap and MarketVision plottables rebuild their own settings through the
            ' plottable's methods; only ordinary plottables get per-line color, style and width.
            If moPlottable.HeatMap = True Then
                moPlottable.MakeHeatmap()
            ElseIf moPlottable.MarketVision = True Then
                moPlottable.MakeMarketVision()
            Else
                For nIndex = 0 To moPlottable.NumLines - 1
                    If oClone IsNot Nothing Then
                        moPlottable.LineColor(nIndex) = oClone.LineColor(nIndex)
                        moPlottable.LineStyle(nIndex) = oClone.LineStyle(nIndex)
                        moPlottable.LineWidth(nIndex) = oClone.LineWidth(nIndex)
                    Else
                        moPlottable.LineColor(nIndex) = moPlottable.LineColorDefault(nIndex)
                        moPlottable.LineStyle(nIndex) = moPlottable.LineStyleDefault(nIndex)
                        moPlottable.LineWidth(nIndex) = moPlottable.LineWidthDefault(nIndex)
                    End If
                Next
            End If

            If oClone IsNot Nothing Then
                ' Without a clone the symbol, country and exchange become empty and the symbol
                ' type NotSet.
                moPlottable.SetSymbol(oClone.Symbol, oClone.Country, oClone.Exchange, oClone.SymbolType)
            Else
                moPlottable.SetSymbol("", "", "", EldeLin.enuSymbolType.enuSymbolTypeNotSet)
            End If
            ' Timeframe 0 is the "Current" entry, index 3 in cmbTimeframe, and the alignment
            ' method is the default option.
            moPlottable.SetTimeframe(0)
            moPlottable.SetTimeframeMethod(EldeLin.enuHigherTimeframesMethod.enuAlign)

            ' Only values are reloaded; the layout from ArrangeControls stays as it is.
            SetControls(moPlottable)
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
        End Try
    End Sub

#End Region

#Region " Properties "
    ' ----------------------------------------------------------------
    ' Procedure : Plottable  [public property]
    ' Purpose   : Get and/or set CPlottable Object
    ' Parameters: No parameters.
    '
    ' Returns   : EldeLin CPlottable object to provide method
    '             access to the calling program.
    ' ----------------------------------------------------------------
    '
    Public Property Plottable() As EldeLin.CPlottableBase
        Get
            Dim nameOfMethodSeri As String = String.Empty
            Try
                ' Returns the stored object itself, so changes made through it show up in the
                ' chart and are also what the controls edit.
                Plottable = moPlottable
            Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
                modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.CPlottableBase)
            ' Replaces the object without rebuilding or reloading controls; Initialize is what
            ' builds the controls for a plottable.
            moPlottable = Value
        End Set
    End Property

    ' ----------------------------------------------------------------
    ' Procedure : HasErrors
    ' Purpose   : Get has errors flag.
    '
    ' Returns   : A boolean flag used to identify cases when
    '             incorrect parameters have been entered.
    ' ----------------------------------------------------------------
    '
    Public ReadOnly Property HasErrors() As Boolean
        Get
            Dim nameOfMethodSeri As String = String.Empty
            Try
                ' Reflects only the result of the most recent parameter edit and starts False.
                HasErrors = mbHasErrors
            Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
                modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, False)
            End Try
        End Get
    End Property
#End Region

#Region " Private Methods incl Property Setting Code "
    ' ----------------------------------------------------------------
    ' Procedure : InitializeControls
    ' Purpose   : Initialize Control Properties for each control
    '             on the form.
    '
    ' Input     : oPlottable - CPlottableBase - Object Containing
    '               Parameter And Line Values.
    ' ----------------------------------------------------------------
    '
    Private Sub InitializeControls(ByVal oPlottable As EldeLin.CPlottableBase)
        Dim i As Integer
        Dim j As Integer
        Dim anDataValues() As Integer = Nothing
        Dim asDataTexts() As String = Nothing

        ' Cleared only at the end of SetControls, which Initialize calls next.
        mbSettingControls = True    'dont execute events when setting controls

        ' ReDim to -1 gives zero-length arrays, so each ReDim Preserve to Length below grows an
        ' array by one: from Length 0 it becomes one element with the new control at index 0.
        ReDim maoName(-1)
        ReDim maoValueRadio(-1)
        ReDim maoValueBoolean(-1)
        ReDim maoRangeEdit(-1)
        ReDim maoValueRange(-1)
        ReDim manRangeParam(-1)
        ReDim maoValueString(-1)
        ReDim maoValueEnum(-1)

        Dim nIndex As Integer = 0
        Dim nRadioIndex As Integer
        Dim nTypeListItem As TypeListItem
        Dim bVisible As Boolean
        ' Every parameter loop in this control skips non-editable CPatternBase parameters the same
        ' way, so the k-th label or editor always belongs to the k-th shown parameter.
        For i = 0 To oPlottable.NumParameters - 1
            If TypeOf oPlottable Is EldeLin.CPatternBase Then
                If DirectCast(oPlottable, EldeLin.CPatternBase).ParameterEditable(i) = False Then
                    Continue For
                End If
            End If
            ' One label per shown parameter, so maoName indexes are shown positions.
            ReDim Preserve maoName(maoName.Length)
            maoName(maoName.Length - 1) = New System.Windows.Forms.Label()
            maoName(maoName.Length - 1).Text = oPlottable.ParameterName(i) & ":"
            maoName(maoName.Length - 1).Parent = Me.fraParameters

            ' In heatmap mode each shown parameter also gets a radio in the same row; only Integer
            ' and Float parameters show theirs. Tag is a running count over numeric parameters, so
            ' for parameters of type Integer, String and Float the visible radios get tags 0 and
            ' 1, the same positions as their range controls.
            If oPlottable.HeatMap = True Then
                ReDim Preserve maoValueRadio(maoValueRadio.Length)
                maoValueRadio(maoValueRadio.Length - 1) = New System.Windows.Forms.RadioButton()
                With maoValueRadio(maoValueRadio.Length - 1)
                    .Parent = Me.fraParameters

                    bVisible = (oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger Or _
                                oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger Or _
                                oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat)
                    .Visible = bVisible
                    If bVisible = True Then
                        .Tag = nRadioIndex
                        nRadioIndex += 1
                        ' Only visible radios get this handler, which disables the matching text
                        ' box and scrollbar while the radio is checked.
                        AddHandler .CheckedChanged, AddressOf HeatmapIndex_Changed
                    End If

                End With
            End If

            Select Case oPlottable.ParameterType(i)
                ' A checkbox per Boolean parameter; Tag is the loop index i, which
                ' ParamValue_Changed passes through ParameterIndex.
                Case EldeLin.enuParamType.enuParamTypeBoolean
                    ReDim Preserve maoValueBoolean(maoValueBoolean.Length)
                    maoValueBoolean(maoValueBoolean.Length - 1) = New System.Windows.Forms.CheckBox()
                    With maoValueBoolean(maoValueBoolean.Length - 1)
                        .Tag = i
                        .Parent = Me.fraParameters
                        AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                    End With
                ' Numeric parameters get a text box plus a scrollbar that share one Tag, their
                ' position in the range arrays; the text box is committed on Leave by
                ' ParamEditValue_Leave.
                Case EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat
                    ReDim Preserve maoRangeEdit(maoRangeEdit.Length)
                    maoRangeEdit(maoRangeEdit.Length - 1) = New System.Windows.Forms.TextBox()
                    With maoRangeEdit(maoRangeEdit.Length - 1)
                        .Parent = Me.fraParameters
                        .Tag = maoRangeEdit.Length - 1
                        AddHandler .Leave, AddressOf ParamEditValue_Leave
                    End With

                    ReDim Preserve maoValueRange(maoValueRange.Length)
                    maoValueRange(maoValueRange.Length - 1) = New System.Windows.Forms.HScrollBar()
                    With maoValueRange(maoValueRange.Length - 1)
                        ' The scrollbar works only when the display range is positive. Float bars
                        ' run 0 to 100 and are scaled by TranslateScrollValue: with display range
                        ' 0.5 to 2.5, position 50 gives 0.5 + 50 * 2 / 100 = 1.5. Integer bars use
                        ' the display range itself.
                        If oPlottable.ParameterDisplayMax(i) - oPlottable.ParameterDisplayMin(i) > 0 Then
                            .SmallChange = 1
                            .LargeChange = 1
                            If oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat Then
                                .Minimum = 0
                                .Maximum = 100
                            Else
                                .Minimum = oPlottable.ParameterDisplayMin(i)
                                .Maximum = oPlottable.ParameterDisplayMax(i)
                            End If
                        Else
                            ' A zero or negative display range disables the bar, its text box and
                            ' the label; SetControls then leaves the bar position alone.
                            .Enabled = False
                            maoRangeEdit(maoRangeEdit.Length - 1).Enabled = False
                            maoName(maoName.Length - 1).Enabled = False
                        End If

                        .Tag = maoValueRange.Length - 1
                        .Parent = Me.fraParameters
                        AddHandler .ValueChanged, AddressOf ParamValue_Changed
                    End With
                    ReDim Preserve manRangeParam(manRangeParam.Length)
                    ' Stores nIndex, the shown-parameter position, not the plottable index i.
                    manRangeParam(manRangeParam.Length - 1) = nIndex
                Case EldeLin.enuParamType.enuParamTypeString
                    ReDim Preserve maoValueString(maoValueString.Length)
                    maoValueString(maoValueString.Length - 1) = New System.Windows.Forms.TextBox()
                    With maoValueString(maoValueString.Length - 1)
                        .Tag = i
                        .Parent = Me.fraParameters
                        ' String parameters are committed when focus leaves the text box, not on
                        ' every keystroke.
                        AddHandler .Leave, AddressOf ParamValue_Changed
                    End With
                ' Enum parameters get a fixed drop-down list. ParameterDisplayEnum returns the
                ' item count and the loop then reads anDataValues and asDataTexts, so the call
                ' must fill both arrays.
                Case EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeBoolean     'numeric enum
                    ReDim Preserve maoValueEnum(maoValueEnum.Length)
                    maoValueEnum(maoValueEnum.Length - 1) = New System.Windows.Forms.ComboBox()
                    With maoValueEnum(maoValueEnum.Length - 1)
                        '... enduser readable items
                        .Sorted = False
                        .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                        'get array of enum names/values
                        For j = 0 To oPlottable.ParameterDisplayEnum(i, anDataValues, asDataTexts) - 1
                            ' Each item keeps its text for display and its numeric value for
                            ' ParamValue_Changed.
                            nTypeListItem = New TypeListItem(CStr(asDataTexts.GetValue(j)), CInt(anDataValues.GetValue(j)))
                            .Items.Add(nTypeListItem)
                        Next j
                        .Tag = i
                        .Parent = Me.fraParameters
                        AddHandler .SelectedIndexChanged, AddressOf ParamValue_Changed
                    End With
                Case Else
                    ' Thrown for any other parameter type; Initialize's catch handles it only if
                    ' the filter accepts it.
                    Throw New System.NotImplementedException("Parameter type " & oPlottable.ParameterType(i).ToString & " not implemented.")
            End Select
            ' Counts shown parameters only, so it skips with the same rule as the loop's Continue.
            nIndex += 1

        Next

        ' AndAlso binds tighter than OrElse, so this is quick MarketVision mode, or a plottable
        ' that is a heatmap or MarketVision. In both cases the line-settings frame becomes a
        ' three-color picker.
        If (mbQuick = True AndAlso mbMTVIsion = True) OrElse _
        oPlottable IsNot Nothing AndAlso (oPlottable.HeatMap OrElse oPlottable.MarketVision) Then
            ' The frame is cut just below the color button, which hides the width and style rows
            ' underneath it.
            Me.fraLineSettings.Height = Me.cmdChangeColor.Bottom + mnHMARGIN
            ' Reads moPlottable rather than oPlottable, relying on Initialize having stored the
            ' same object first.
            If moPlottable.HeatMap Then
                Me.fraLineSettings.Text = modLocalize.TL("Heatmap Color Settings")
            Else
                Me.fraLineSettings.Text = modLocalize.TL("MTVision Color Settings")
            End If
            Me.lblLineName.Text = modLocalize.TL("Value:")
            Me.lblLineWidth.Visible = False
            Me.udLineWidth.Visible = False
            Me.lblLineStyle.Visible = False
            Me.cmbLineStyle.Visible = False

            With Me.cmbLineName
                .Sorted = False
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                ' The fixed order 0 Low, 1 Middle, 2 High is what cmdChangeColor_Click and
                ' cmbLineName_SelectedIndexChanged switch on.
                .Items.Add("Low Color")
                .Items.Add("Middle Color")
                .Items.Add("High Color")
            End With
            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            ' The handler is attached before the selection is set, so this fires it once and fills
            ' the swatch for entry 0.
            Me.cmbLineName.SelectedIndex = 0
        ElseIf mbQuick OrElse oPlottable.NumLines > 0 Then
            Me.lblLineStyle.Visible = False
            Me.cmbLineStyle.Visible = True

            With Me.cmbLineStyle
                .Sorted = False
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                ' Same 0 to 4 list as in InitializeFulcrum; SetControls puts LineStyle straight
                ' into SelectedIndex and the style handler stores nValue, so index and value must
                ' stay equal.
                .Items.Add(New TypeListItem("Solid", 0))
                .Items.Add(New TypeListItem("Dash", 1))
                .Items.Add(New TypeListItem("Dot", 2))
                .Items.Add(New TypeListItem("Dash-Dot", 3))
                .Items.Add(New TypeListItem("Dash-Dot-Dot", 4))
            End With
            With Me.cmbLineName
                .Sorted = False
                .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            End With
            ' One entry per line in line order, so a list index is a line index for LineColor,
            ' LineWidth and LineStyle. The list needs at least one entry for the SelectedIndex of
            ' 0 below; ComboBox throws ArgumentOutOfRangeException on an empty list.
            For i = 0 To oPlottable.NumLines - 1
                Me.cmbLineName.Items.Add(oPlottable.LineName(i))
            Next
            Me.udLineWidth.Minimum = 1
            Me.udLineWidth.Maximum = 10

            Me.cmbLineName.SelectedIndex = 0
            ReSetLinePropertyControls(0)

            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            AddHandler Me.cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            AddHandler Me.udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged
        End If

        ' Seven fixed entries where list index k means timeframe 3 - k: index 0 is +3, index 3 is
        ' Current (0), index 6 is -3. SetControls and cmbTimeframe_SelectedIndexChanged both use
        ' this mapping. Clearing first keeps repeated calls from stacking entries.
        cmbTimeframe.Items.Clear()
        cmbTimeframe.Items.Add(modLocalize.TL("Current +3")) '3
        cmbTimeframe.Items.Add(modLocalize.TL("Current +2")) '2
        cmbTimeframe.Items.Add(modLocalize.TL("Current +1")) '1
        cmbTimeframe.Items.Add(modLocalize.TL("Current")) '0
        cmbTimeframe.Items.Add(modLocalize.TL("Current -1")) '-1
        cmbTimeframe.Items.Add(modLocalize.TL("Current -2")) '-2
        cmbTimeframe.Items.Add(modLocalize.TL("Current -3")) '-3
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : ParameterIndex
    ' Purpose   : Return Parameter Index for processing.
    '
    ' Input     : nTag - Integer - Int Associated with Tag.
    '
    ' Returns   : Integer Value of Parameter.
    ' ----------------------------------------------------------------
    '
    Private Function ParameterIndex(ByVal nTag As Integer) As Integer
        ' Maps a shown-parameter position to the plottable's parameter index by counting only
        ' editable parameters. With four parameters where index 1 is not editable, positions 0, 1,
        ' 2 map to 0, 2, 3. For other plottables it returns nTag unchanged.
        Dim i As Integer
        Dim nVisibleParamIdx As Integer

        For i = 0 To moPlottable.NumParameters - 1
            If TypeOf moPlottable Is EldeLin.CPatternBase Then
                If DirectCast(moPlottable, EldeLin.CPatternBase).ParameterEditable(i) = False Then
                    Continue For
                End If
            End If
            If nVisibleParamIdx = nTag Then
                ParameterIndex = i
                Exit Function
            End If
            nVisibleParamIdx += 1
        Next
        ' A position past the last shown parameter falls through and is returned as is.
        ParameterIndex = nTag
    End Function

    ' ----------------------------------------------------------------
    ' Procedure : ReSetLinePropertyControls
    ' Purpose   : This function is called when a user selects
    '             a line index to disable the controls in certain
    '             inmstances.
    '
    ' Input     : nIndex - Integer - Line Index.
    '
    ' Properties: Returns without setting property if given
    '             property value is not found.
    ' ----------------------------------------------------------------
    '
    Private Sub ReSetLinePropertyControls(ByVal nIndex As Integer)

        ' Everything is enabled first so that restrictions left from the previously selected line
        ' do not carry over.
        Me.cmdChangeColor.Enabled = True
        Me.udLineWidth.Enabled = True
        Me.cmbLineStyle.Enabled = True

        ' LineProperty names what the plottable fixes itself: Color locks the color button,
        ' ColorWidth also locks the width, All also locks the style; any other value leaves all
        ' three editable.
        If moPlottable.LineProperty(nIndex) = EldeLin.CPlottableBase.GivenProperty.Color Then
            Me.cmdChangeColor.Enabled = False
        ElseIf moPlottable.LineProperty(nIndex) = EldeLin.CPlottableBase.GivenProperty.ColorWidth Then
            Me.cmdChangeColor.Enabled = False
            Me.udLineWidth.Enabled = False
        ElseIf moPlottable.LineProperty(nIndex) = EldeLin.CPlottableBase.GivenProperty.All Then
            Me.cmdChangeColor.Enabled = False
            Me.udLineWidth.Enabled = False
            Me.cmbLineStyle.Enabled = False
        End If

    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : ArrangeControls
    ' Purpose   : Method to position the controls as required
    '             so that they are correctly visible to the user.
    '
    ' Input     : oPlottable - CPlottableBase - Object Containing
    '             Param and Color Values
    '             bEditParameters - Boolean - Dictates whether
    '             or not to show the parameters frame.
    '             bEditSymbol - Boolean - Dictates whether to
    '             show the Symbol entry frame.
    '             bEditLineStyles - Boolean - Show Line Settings
    '             frame.
    ' ----------------------------------------------------------------
    '
    Private Sub ArrangeControls(ByVal oPlottable As EldeLin.CPlottableBase, ByVal bEditParameters As Boolean, ByVal bEditSymbol As Boolean, ByVal bEditLineStyles As Boolean)
        ' Places the parameter rows in columns, then stacks the remaining frames below and sizes
        ' the whole control. The per-type counters pick editors in the order InitializeControls
        ' created them, so the k-th Boolean parameter uses maoValueBoolean(k).
        Dim nFrameWidth As Integer
        Dim nWidth As Integer
        Dim i As Integer
        Dim nBoolIndex As Integer
        Dim nRangeIndex As Integer
        Dim nStrIndex As Integer
        Dim nEnumIndex As Integer
        Dim nLeft As Integer
        Dim nLeftCol As Integer = 20
        Dim nRightCol As Integer = 20
        Dim nMaxLeftRight As Integer = 20
        Dim nTop As Integer
        Dim bHasRange As Boolean
        Dim bNewCol As Boolean
        Dim bAddFrameHeight As Boolean
        Dim nParameterIndex As Integer

        nFrameWidth = Me.fraParameters.Width
        ' Editors start at x 150, which puts labels at 20. With a 400 wide frame, nWidth is 400 -
        ' 140 - 20 = 240: checkboxes, string boxes and combos get 240, a numeric pair gets a 35
        ' wide text box and a 205 wide scrollbar.
        nLeft = 150
        nWidth = Me.fraParameters.Width - mnCONTROL_WIDTH - (20)
        Dim nHeight As Integer = 20
        nTop = mnTOP
        nMaxLeftRight = mnTOP

        For i = 0 To oPlottable.NumParameters - 1
            If TypeOf oPlottable Is EldeLin.CPatternBase Then
                If DirectCast(oPlottable, EldeLin.CPatternBase).ParameterEditable(i) = False Then
                    Continue For
                End If
            End If

            'Size and place the Name label
            maoName(nParameterIndex).Left = nLeft - mnCONTROL_WIDTH + mnHMARGIN
            ' Labels sit 5 pixels lower than their editor so the text lines up with the editor's
            ' middle.
            maoName(nParameterIndex).Top = nTop + 5
            maoName(nParameterIndex).Height = mnTOP
            maoName(nParameterIndex).Width = 130
            maoName(nParameterIndex).Show()

            If oPlottable.HeatMap Then
                ' The heatmap radio goes to the far left of the same row.
                maoValueRadio(nParameterIndex).Left = 5
                maoValueRadio(nParameterIndex).Top = nTop
                maoValueRadio(nParameterIndex).Refresh()
            End If

            ' Switches on moPlottable, the same object as oPlottable because Initialize stored it
            ' first.
            Select Case moPlottable.ParameterType(i)
                Case EldeLin.enuParamType.enuParamTypeBoolean
                    With maoValueBoolean(nBoolIndex)
                        'Size and place the Value checkbox 
                        .Left = nLeft
                        .Top = nTop
                        .Height = nHeight
                        .Width = nWidth
                        .Show()

                        nBoolIndex += 1

                    End With
                Case EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger
                    With maoValueRange(nRangeIndex)
                        'Size and place the Value scrollbar
                        .Left = nLeft + 35
                        .Top = nTop
                        .Height = nHeight
                        .Width = nWidth - 35
                        .Show()
                    End With
                    With maoRangeEdit(nRangeIndex)
                        'Size and place the Value editbox
                        .Left = nLeft
                        .Top = nTop
                        .Height = nHeight
                        .Width = 35
                        .Show()
                    End With
                    nRangeIndex += 1
                    bHasRange = True
                Case EldeLin.enuParamType.enuParamTypeString
                    With maoValueString(nStrIndex)
                        'Size and place the Value editbox 
                        .Left = nLeft
                        .Top = nTop
                        .Height = nHeight
                        .Width = nWidth
                        .Show()

                        nStrIndex += 1

                    End With
                Case EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeBoolean     'numeric enum
                    With maoValueEnum(nEnumIndex)
                        'Size and place the Value combobox 
                        .Left = nLeft
                        .Top = nTop
                        .Height = nHeight
                        .Width = nWidth
                        .Show()
                        nEnumIndex += 1
                    End With
                Case Else
                    Throw New System.NotImplementedException("Parameter type " & moPlottable.ParameterType(i).ToString & " not implemented.")
            End Select

            ' Both branches give mnCONTROL_HEIGHT, so every row advances by 20 + 5 = 25; three
            ' rows move nTop from 15 to 90.
            nHeight = IIf(bHasRange, mnCONTROL_HEIGHT, mnCONTROL_HEIGHT)
            nTop = nTop + (nHeight + 5)

            ' Keeps the lowest row bottom over all columns, which sets the parameter frame height.
            If nTop > nMaxLeftRight Then nMaxLeftRight = nTop

            bHasRange = False
            bNewCol = False
            nParameterIndex += 1

            ' After every 15th shown parameter a new column starts, but only when a later
            ' parameter will actually be shown. The new column goes 330 pixels to the right and
            ' the frame widens by the same amount, so 20 shown parameters place the last five at
            ' nLeft 480.
            If (nParameterIndex Mod mnTOP) = 0 Then
                Dim bFoundUneditable As Boolean = True
                For k As Integer = nParameterIndex To oPlottable.NumParameters - 1
                    If Not TypeOf oPlottable Is EldeLin.CPatternBase OrElse DirectCast(oPlottable, EldeLin.CPatternBase).ParameterEditable(k) Then
                        bFoundUneditable = False
                        Exit For
                    End If
                Next
                If bFoundUneditable = False Then
                    nTop = mnTOP
                    nLeft = nLeft + 280 + 20 + 30
                    nFrameWidth = nFrameWidth + 280 + 20 + 30
                End If
            End If

        Next i

        ' The parameter frame shows only in full mode, with parameters and with bEditParameters;
        ' its height is the lowest row plus 5, so three rows give 95, and the next frame's
        ' position starts below it.
        If mbQuick = False AndAlso oPlottable.NumParameters > 0 AndAlso _
                bEditParameters = True Then
            Me.fraParameters.Visible = True
            Me.fraParameters.Height = nMaxLeftRight + 5
            Me.fraParameters.Width = nFrameWidth
            nTop = fraParameters.Top + fraParameters.Height
            bAddFrameHeight = True
        Else
            ' Hidden frames are collapsed to zero height so the Top + Height arithmetic for later
            ' frames skips them.
            Me.fraParameters.Visible = False
            Me.fraParameters.Height = 0
            nTop = mnTOP
        End If


        ' Heatmap settings go 5 below the parameter frame, the MarketVision frame is collapsed,
        ' and the heatmap labels and boxes move to x 20 and 150, the same columns as the parameter
        ' labels and editors.
        If mbQuick = False AndAlso oPlottable.HeatMap = True Then
            Me.fraHeatmap.Visible = True
            Me.fraHeatmap.Top = fraParameters.Top + fraParameters.Height + 5

            Me.fraMTVision.Visible = False
            Me.fraMTVision.Top = fraParameters.Bottom 'hide the mtvision frame
            Me.fraMTVision.Height = 0
            nTop = fraHeatmap.Top + fraHeatmap.Height
            Me.lblMin.Left = 20
            Me.lblMax.Left = 20
            Me.lblInc.Left = 20
            Me.txtMin.Left = 150
            Me.txtMax.Left = 150
            Me.txtIncrement.Left = 150
            bAddFrameHeight = True
        ElseIf oPlottable.MarketVision Then
            Me.fraHeatmap.Visible = False
            Me.fraMTVision.Visible = True
            Me.fraMTVision.Top = fraParameters.Top + fraParameters.Height + 5
            nTop = fraMTVision.Top + fraMTVision.Height
            bAddFrameHeight = True
            Me.lblTimeFrame.Visible = False
            Me.cmbTimeframe.Visible = False
        Else
            Me.fraHeatmap.Visible = False
            ' Both optional frames are parked at the parameter frame's bottom with zero height, so
            ' the line settings can be placed relative to them.
            Me.fraHeatmap.Top = fraParameters.Bottom 'hide the heatmap frame parameters
            Me.fraHeatmap.Height = 0

            Me.fraMTVision.Visible = False
            Me.fraMTVision.Top = fraParameters.Bottom 'hide the mtvision frame
            Me.fraMTVision.Height = 0

        End If

        'line settings - show?
        If oPlottable.NumLines > 0 AndAlso _
                bEditLineStyles = True Then
            ' The line-settings frame shows only when there are lines and bEditLineStyles is set.
            Me.fraLineSettings.Visible = True
            ' The frame goes 5 below the MarketVision frame, 5 below the heatmap frame (which is
            ' collapsed to the parameter frame's bottom when unused), or, when no parameter frame
            ' exists, directly at the heatmap frame's position.
            If oPlottable.MarketVision = True Then
                Me.fraLineSettings.Top = fraMTVision.Top + fraMTVision.Height + 5
            ElseIf mbQuick = False AndAlso oPlottable.NumParameters > 0 Then
                Me.fraLineSettings.Top = fraHeatmap.Top + fraHeatmap.Height + 5
            Else
                Me.fraLineSettings.Top = fraHeatmap.Top
            End If

            nTop = fraLineSettings.Top + fraLineSettings.Height
        Else
            Me.fraLineSettings.Visible = False
        End If

        ' And binds tighter than OrElse here, so quick mode always shows the symbol and
        ' higher-timeframe frames, while full mode shows them only for INSIndicator or IOTSystem
        ' plottables with both edit flags set.
        If mbQuick OrElse (TypeOf oPlottable Is EldeLin.INSIndicator OrElse TypeOf oPlottable Is EldeLin.IOTSystem) And bEditParameters And bEditSymbol Then
            'symbol entry - show?
            Me.fraSymbol.Visible = True
            Me.fraSymbol.Top = nTop + 5
            nTop = fraSymbol.Top + fraSymbol.Height

            Me.fraHigherTimeframes.Visible = True
            Me.fraHigherTimeframes.Top = nTop + 5
            nTop = fraHigherTimeframes.Top + fraHigherTimeframes.Height
            ' In full mode this turns the message frame on; in quick mode it clears any earlier
            ' setting, so quick mode never shows it.
            bAddFrameHeight = Not mbQuick
        Else
            Me.fraHigherTimeframes.Visible = False
            Me.fraSymbol.Visible = False
        End If

        '= don't show unless necessary 
        ' change the bAddFrameHeight parameter in the 'if' above to 'true' if you want to 
        ' alwayss the message panel is displayed
        If bAddFrameHeight Then
            Me.fraMessage.Visible = True
            Me.fraMessage.Top = nTop + 5
            nTop = fraMessage.Top + fraMessage.Height
        Else
            Me.fraMessage.Visible = False
        End If

        ' The control ends at the bottom of the last placed frame and takes the parameter frame's
        ' width, which includes any extra columns.
        Me.Height = nTop
        Me.Width = nFrameWidth
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : SetControls
    ' Purpose   : Method to place data from the Plottable object
    '             into the appropriate controls of the form.
    '
    ' Input     : Object oPlottable - CPlottableBase - Object
    '             Containing Parameter and Color Data
    '             To be Loaded
    ' ----------------------------------------------------------------
    '
    Private Sub SetControls(ByVal oPlottable As EldeLin.CPlottableBase)
        ' Copies values from oPlottable into the controls InitializeControls built, walking the
        ' per-type arrays in creation order. Each assignment is wrapped in RemoveHandler and
        ' AddHandler so loading does not write back, validate or raise events.
        Dim i As Integer
        Dim j As Integer
        Dim anDataValues() As Integer = Nothing
        Dim asDataTexts() As String = Nothing

        ' Already set by InitializeControls during Initialize; set again for calls from
        ' RestoreDefaultValues.
        mbSettingControls = True    'dont execute events when setting controls

        Dim nBoolIndex As Integer
        Dim nRangeIndex As Integer
        Dim nStrIndex As Integer
        Dim nEnumIndex As Integer
        Dim bHasRange As Boolean
        Dim nParamIndex As Integer

        ' Quick mode hides the parameter frame, so parameter values are not loaded.
        If mbQuick = False Then
            'parameters
            For i = 0 To oPlottable.NumParameters - 1
                If TypeOf oPlottable Is EldeLin.CPatternBase Then
                    If DirectCast(oPlottable, EldeLin.CPatternBase).ParameterEditable(i) = False Then
                        Continue For
                    End If
                End If
                Select Case oPlottable.ParameterType(i)
                    Case EldeLin.enuParamType.enuParamTypeBoolean
                        With maoValueBoolean(nBoolIndex)
                            RemoveHandler .CheckedChanged, AddressOf ParamValue_Changed
                            ' Any nonzero value shows as checked; ParamValue_Changed stores a
                            ' checked box as -1.
                            .Checked = (oPlottable.ParameterValue(i) <> 0)
                            AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                        End With
                        nBoolIndex += 1
                    Case EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger
                        With maoRangeEdit(nRangeIndex)
                            RemoveHandler .Leave, AddressOf ParamEditValue_Leave
                            If oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat Then
                                ' Float text gets two decimals and integer text none: 1.5 shows as
                                ' 1.50, 14 as 14.
                                .Text = Format(oPlottable.ParameterValue(i), "0.00")
                            Else
                                .Text = Format(oPlottable.ParameterValue(i), "0")
                            End If
                            AddHandler .Leave, AddressOf ParamEditValue_Leave
                        End With
                        With maoValueRange(nRangeIndex)
                            ' The bar is only set when its display range is positive, matching the
                            ' controls InitializeControls enabled. Float values go through
                            ' TranslateToScrollValue: display range 0.5 to 2.5 and value 1.0 give
                            ' (0.5 / 2) * 100 = 25. Integer values are clamped to the display
                            ' range because the scrollbar throws for a Value outside Minimum to
                            ' Maximum.
                            If oPlottable.ParameterDisplayMax(i) - oPlottable.ParameterDisplayMin(i) > 0 Then
                                RemoveHandler .ValueChanged, AddressOf ParamValue_Changed
                                If oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat Then
                                    .Value = TranslateToScrollValue(oPlottable.ParameterDisplayMin(i), oPlottable.ParameterDisplayMax(i), oPlottable.ParameterValue(i), .Maximum)
                                ElseIf CInt(oPlottable.ParameterValue(i)) < CInt(oPlottable.ParameterDisplayMin(i)) Then
                                    .Value = oPlottable.ParameterDisplayMin(i)
                                ElseIf CInt(oPlottable.ParameterValue(i)) > CInt(oPlottable.ParameterDisplayMax(i)) Then
                                    .Value = oPlottable.ParameterDisplayMax(i)
                                Else
                                    .Value = oPlottable.ParameterValue(i)
                                End If
                                AddHandler .ValueChanged, AddressOf ParamValue_Changed
                            End If
                        End With
                        nRangeIndex += 1
                        bHasRange = True
                    Case EldeLin.enuParamType.enuParamTypeString
                        With maoValueString(nStrIndex)
                            RemoveHandler .Leave, AddressOf ParamValue_Changed
                            .Text = oPlottable.ParameterValueString(i)
                            AddHandler .Leave, AddressOf ParamValue_Changed
                        End With
                        nStrIndex += 1
                    Case EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeBoolean     'numeric enum
                        With maoValueEnum(nEnumIndex)
                            RemoveHandler .SelectedIndexChanged, AddressOf ParamValue_Changed
                            'find matching index and set combobox selected index
                            For j = 0 To oPlottable.ParameterDisplayEnum(i, anDataValues, asDataTexts) - 1
                                If oPlottable.ParameterValue(i) = CSng(anDataValues.GetValue(j)) Then
                                    .SelectedIndex = j
                                End If
                            Next j
                            ' No match falls back to the first entry; since the handler is
                            ' detached, the plottable keeps its own value rather than taking that
                            ' entry's value.
                            If .SelectedIndex < 0 Then
                                .SelectedIndex = 0
                            End If
                            AddHandler .SelectedIndexChanged, AddressOf ParamValue_Changed
                        End With
                        nEnumIndex += 1
                    Case Else
                        Throw New System.NotImplementedException("Parameter type " & oPlottable.ParameterType(i).ToString & " not implemented.")
                End Select
                nParamIndex += 1
            Next
        End If

        ' Heatmap mode: marks the current heatmap parameter's radio. bHasRange, which the
        ' parameter loop above also sets for any numeric parameter, decides whether the fallback
        ' below runs.
        If oPlottable.HeatMap Then

            'heatmap paramter selection (only numeric parameters)
            For i = 0 To oPlottable.NumParameters - 1
                With maoValueRadio(i)
                    ' Nothing is removed the first time, so the AddHandler below leaves
                    ' ParamValue_Changed on every radio; a radio click then reaches the heatmap
                    ' branch of ParamValue_Changed, which stores the checked radio as
                    ' HeatmapParameterIndex.
                    RemoveHandler .CheckedChanged, AddressOf ParamValue_Changed
                    'check if parameter is currently selected as heatmap parameter
                    If i = oPlottable.HeatmapParameterIndex Then
                        If oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger OrElse _
                                oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger OrElse _
                                oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat Then
                            ' HeatmapIndex_Changed is still attached, so checking the radio also
                            ' disables that parameter's own text box and scrollbar.
                            maoValueRadio(i).Checked = True
                            bHasRange = True
                        End If
                    End If
                    AddHandler .CheckedChanged, AddressOf ParamValue_Changed
                End With
            Next
            'if a selectable radio button range was not found when loading, check first numeric in list
            If bHasRange = False Then
                For i = 0 To oPlottable.NumParameters - 1
                    If oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger OrElse _
                            oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeInteger OrElse _
                            oPlottable.ParameterType(i) = EldeLin.enuParamType.enuParamTypeFloat Then
                        ' Picks the first numeric parameter, stores it in the plottable and checks
                        ' its radio; both radio handlers run for it.
                        oPlottable.HeatmapParameterIndex = i
                        maoValueRadio(i).Checked = True
                        Exit For
                    End If
                Next
            End If

            'set heatmap parameter settings
            RemoveHandler Me.txtMin.Leave, AddressOf ParamValue_Changed
            ' Setting Text does not raise Leave, but the TextChanged validation runs for each box
            ' in turn, while the others may still hold older text.
            Me.txtMin.Text = Me.moPlottable.HeatmapParameterMinimum.ToString
            AddHandler Me.txtMin.Leave, AddressOf ParamValue_Changed
            RemoveHandler Me.txtMax.Leave, AddressOf ParamValue_Changed
            Me.txtMax.Text = Me.moPlottable.HeatmapParameterMaximum.ToString
            AddHandler Me.txtMax.Leave, AddressOf ParamValue_Changed
            RemoveHandler Me.txtIncrement.Leave, AddressOf ParamValue_Changed
            Me.txtIncrement.Text = Me.moPlottable.HeatmapParameterIncrement.ToString
            AddHandler Me.txtIncrement.Leave, AddressOf ParamValue_Changed

            'set the low color, mid color and high color controls and listes
            RemoveHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            ' Shows the low color, matching the first entry of cmbLineName.
            Me.lblPickedColor.BackColor = Me.moPlottable.HeatmapLowColor
            'remove and re-add the handler before and after to avoid event firing, as the handler figures out a random
            'color in the combobox selected index changed event, and the value selected would be random instead of containing
            'one of the three correct values
            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged

        ElseIf oPlottable.MarketVision Then
            ' The option buttons are detached so that checking the stored bin method does not
            ' write the method back. A method with none of the three values leaves the buttons as
            ' they are.
            RemoveHandler Me.optMTVAutomatic.CheckedChanged, AddressOf ParamValue_Changed
            RemoveHandler Me.optMTVEqualBinSize.CheckedChanged, AddressOf ParamValue_Changed
            RemoveHandler Me.OptMTVCustomBoundaries.CheckedChanged, AddressOf ParamValue_Changed

            Select Case moPlottable.MTVBinMethod
                Case EldeLin.enuMTVisionBinMethod.enuAuto
                    optMTVAutomatic.Checked = True
                Case EldeLin.enuMTVisionBinMethod.enuEqualSize
                    optMTVEqualBinSize.Checked = True
                Case EldeLin.enuMTVisionBinMethod.enuCustom
                    OptMTVCustomBoundaries.Checked = True
            End Select

            AddHandler Me.optMTVAutomatic.CheckedChanged, AddressOf ParamValue_Changed
            AddHandler Me.optMTVEqualBinSize.CheckedChanged, AddressOf ParamValue_Changed
            AddHandler Me.OptMTVCustomBoundaries.CheckedChanged, AddressOf ParamValue_Changed

            RemoveHandler Me.txtMTVLow.Leave, AddressOf ParamValue_Changed
            Me.txtMTVLow.Text = Me.moPlottable.MTVBinMinimum.ToString
            AddHandler Me.txtMTVLow.Leave, AddressOf ParamValue_Changed
            RemoveHandler Me.txtMTVHigh.Leave, AddressOf ParamValue_Changed
            Me.txtMTVHigh.Text = Me.moPlottable.MTVBinMaximum.ToString
            AddHandler Me.txtMTVHigh.Leave, AddressOf ParamValue_Changed
            RemoveHandler Me.txtMTVBins.Leave, AddressOf ParamValue_Changed
            Me.txtMTVBins.Text = Me.moPlottable.MTVBinNumbers.ToString
            AddHandler Me.txtMTVBins.Leave, AddressOf ParamValue_Changed
            RemoveHandler Me.txtMTVCustomBoundaries.Leave, AddressOf ParamValue_Changed
            ' A missing custom-boundaries value leaves the box text unchanged.
            If moPlottable.MTVBinCustom IsNot Nothing Then
                Me.txtMTVCustomBoundaries.Text = Me.moPlottable.MTVBinCustom.ToString
            End If
            AddHandler Me.txtMTVCustomBoundaries.Leave, AddressOf ParamValue_Changed
            'set the low color, mid color and high color controls and listes
            Me.lblPickedColor.BackColor = Me.moPlottable.HeatmapLowColor
            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
        ElseIf mbQuick OrElse oPlottable.NumLines > 0 Then
            RemoveHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            RemoveHandler Me.cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            RemoveHandler Me.udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged
            Me.lblPickedColor.BackColor = moPlottable.LineColor(Me.cmbLineName.SelectedIndex)
            Me.udLineWidth.Value = moPlottable.LineWidth(Me.cmbLineName.SelectedIndex)
            Me.cmbLineStyle.SelectedIndex = moPlottable.LineStyle(Me.cmbLineName.SelectedIndex)
            AddHandler Me.cmbLineName.SelectedIndexChanged, AddressOf cmbLineName_SelectedIndexChanged
            AddHandler Me.cmbLineStyle.SelectedIndexChanged, AddressOf cmbLineStyle_SelectedIndexChanged
            AddHandler Me.udLineWidth.ValueChanged, AddressOf udLineWidth_ValueChanged
        End If

        Me.txtSymbol.Text = oPlottable.Symbol

        ' Timeframe 0 selects index 3 and +2 selects index 1, so only -3 to 3 fit. This raises
        ' cmbTimeframe_SelectedIndexChanged, which re-sets the same timeframe and updates the
        ' option enablement but does not raise SymbolChanged, since mbSettingControls is still
        ' True.
        cmbTimeframe.SelectedIndex = 3 - oPlottable.Timeframe

        ' The option handlers return early during loading, so checking here does not call
        ' SetTimeframeMethod. Unknown methods show as aligned.
        Select Case oPlottable.TimeframeMethod
            Case EldeLin.enuHigherTimeframesMethod.enuAlign
                optAlignHigherTimeframes.Checked = True
            Case EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar
                Me.optUsePreviousFullBar.Checked = True
            Case Else
                Me.optAlignHigherTimeframes.Checked = True
        End Select

        If TypeOf oPlottable Is EldeLin.CIndicatorBase Then
            ' For indicators, higher-timeframe options are usable only for a positive timeframe or
            ' MarketVision, and only when the indicator supports timeframes; this overrides what
            ' the timeframe handler set a moment earlier.
            Me.optAlignHigherTimeframes.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe = True
            Me.optUsePreviousFullBar.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe = True
            Me.fraHigherTimeframes.Enabled = (oPlottable.Timeframe > 0 OrElse oPlottable.MarketVision) AndAlso oPlottable.SupportsTimeframe = True
            Me.lblTimeFrame.Visible = oPlottable.SupportsTimeframe AndAlso Not oPlottable.MarketVision
            Me.cmbTimeframe.Visible = oPlottable.SupportsTimeframe AndAlso Not oPlottable.MarketVision
            If oPlottable.SupportsTimeframe = True AndAlso Not oPlottable.MarketVision Then
                Me.fraSymbol.Text = modLocalize.TL("Symbol and Timeframe")
            Else
                Me.fraSymbol.Text = modLocalize.TL("Symbol")
            End If
        Else
            ' Other plottable types get no timeframe controls at all.
            Me.optAlignHigherTimeframes.Enabled = False
            Me.optUsePreviousFullBar.Enabled = False
            Me.fraHigherTimeframes.Enabled = False
            Me.lblTimeFrame.Visible = False
            Me.cmbTimeframe.Visible = False
        End If

        ' The only place the flag is cleared, so user changes are handled from here on.
        mbSettingControls = False
    End Sub
#End Region

#Region " Event Handlers "
#Region " Event-Raising Methods "
    ' ----------------------------------------------------------------
    ' Procedure : cmdChangeColor_Click
    ' Purpose   : Substitutes color change dialog..
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub cmdChangeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeColor.Click
        'color
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' The dialog opens on the current swatch color; Cancel changes nothing and raises no
            ' event.
            dlgColor.Color = lblPickedColor.BackColor

            If dlgColor.ShowDialog(Me) = DialogResult.OK Then
                lblPickedColor.BackColor = dlgColor.Color
                ' The picked color goes to one target: the selected fulcrum entry as a Win32
                ' value, one of the three shared heatmap colors chosen by list index, or the
                ' selected line. Outside the fulcrum case, a list index other than 0 to 2 in
                ' heatmap or MarketVision mode stores nothing, yet the event is still raised.
                If mbFulcrum Then
                    matFulcrumInfo(cmbLineName.SelectedIndex).nColor = System.Drawing.ColorTranslator.ToWin32(dlgColor.Color)
                Else
                    If moPlottable.HeatMap OrElse moPlottable.MarketVision Then
                        Select Case cmbLineName.SelectedIndex
                            Case 0
                                moPlottable.HeatmapLowColor = dlgColor.Color
                            Case 1
                                moPlottable.HeatmapMiddleColor = dlgColor.Color
                            Case 2
                                moPlottable.HeatmapHighColor = dlgColor.Color
                        End Select
                    Else
                        moPlottable.LineColor(cmbLineName.SelectedIndex) = dlgColor.Color
                    End If
                End If
                RaiseEvent DisplaySettingsChanged()
            End If
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : cmbLineName_SelectedIndexChanged
    ' Purpose   : Selects Color Information For Selected Line.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub cmbLineName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the settings of the newly selected entry. The width and style handlers stay
        ' attached, so when a shown value differs from before they also write it back to the
        ' selected entry and raise DisplaySettingsChanged.
        Dim nameOfMethodSeri As String = String.Empty
        Try
            If mbFulcrum Then
                Me.lblPickedColor.BackColor = System.Drawing.ColorTranslator.FromWin32(matFulcrumInfo(Me.cmbLineName.SelectedIndex).nColor)
                Me.udLineWidth.Value = matFulcrumInfo(Me.cmbLineName.SelectedIndex).nWidth
                Me.cmbLineStyle.SelectedIndex = matFulcrumInfo(Me.cmbLineName.SelectedIndex).nStyle
            Else
                ' In heatmap and MarketVision modes only the swatch changes; width and style are
                ' hidden there.
                If moPlottable.HeatMap OrElse moPlottable.MarketVision Then
                    Select Case cmbLineName.SelectedIndex
                        Case 0
                            Me.lblPickedColor.BackColor = moPlottable.HeatmapLowColor
                        Case 1
                            Me.lblPickedColor.BackColor = moPlottable.HeatmapMiddleColor
                        Case 2
                            Me.lblPickedColor.BackColor = moPlottable.HeatmapHighColor
                    End Select
                Else
                    Me.lblPickedColor.BackColor = moPlottable.LineColor(Me.cmbLineName.SelectedIndex)
                    Dim nWidth As Short = moPlottable.LineWidth(Me.cmbLineName.SelectedIndex)
                    ' Clamped to the 1 to 10 range because NumericUpDown throws outside it: a
                    ' stored width of 0 shows as 1 and 15 shows as 10, and the width handler then
                    ' writes the clamped value to the line.
                    If nWidth < Me.udLineWidth.Minimum Then
                        nWidth = Me.udLineWidth.Minimum
                    End If
                    If nWidth > Me.udLineWidth.Maximum Then
                        nWidth = Me.udLineWidth.Maximum
                    End If
                    Me.udLineWidth.Value = nWidth
                    Me.cmbLineStyle.SelectedIndex = moPlottable.LineStyle(Me.cmbLineName.SelectedIndex)
                    ' Enables or disables the color, width and style editors for the newly
                    ' selected line.
                    ReSetLinePropertyControls(Me.cmbLineName.SelectedIndex)
                End If
            End If
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : cmbLineStyle_SelectedIndexChanged
    ' Purpose   : Changes Line Style Information For Selected
    '             Line.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub cmbLineStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' For fulcrum info the list index itself is stored; for plottables the item's nValue
            ' is stored, which is the same number because the items run 0 to 4 in order.
            If mbFulcrum Then
                matFulcrumInfo(Me.cmbLineName.SelectedIndex).nStyle = Me.cmbLineStyle.SelectedIndex
            Else
                Dim oTLI As TypeListItem = DirectCast(Me.cmbLineStyle.Items(Me.cmbLineStyle.SelectedIndex), TypeListItem)
                moPlottable.LineStyle(Me.cmbLineName.SelectedIndex) = oTLI.nValue
            End If
            RaiseEvent DisplaySettingsChanged()
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : udLineWidth_ValueChanged
    ' Purpose   : Changes Line Width Information For Selected
    '             Line.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub udLineWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' Stores the spinner value for the selected entry in cmbLineName.
            If mbFulcrum Then
                matFulcrumInfo(Me.cmbLineName.SelectedIndex).nWidth = Me.udLineWidth.Value
            Else
                moPlottable.LineWidth(Me.cmbLineName.SelectedIndex) = Me.udLineWidth.Value
            End If
            RaiseEvent DisplaySettingsChanged()
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub


    'handles user clicking the values for fixed range heatmaps
    Private Sub HeatmapIndex_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' A radio's Tag counts numeric parameters in the same order as the range arrays, so
            ' radio k pairs with text box and scrollbar k. manRangeParam(k) gives the shown
            ' position, which indexes the radio array. When another radio in fraParameters is
            ' checked, WinForms unchecks this one and raises this handler again, which re-enables
            ' its editors.
            If TypeOf sender Is RadioButton Then
                Dim nRangeIndex As Integer = CType(CType(sender, System.Windows.Forms.RadioButton).Tag, Integer)
                If nRangeIndex < 0 Then
                    Exit Sub
                End If
                Dim nParameter As Integer = manRangeParam(nRangeIndex)
                Me.maoRangeEdit(nRangeIndex).Enabled = Not Me.maoValueRadio(nParameter).Checked
                Me.maoValueRange(nRangeIndex).Enabled = Not Me.maoValueRadio(nParameter).Checked
            End If

        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try

    End Sub


    ' ----------------------------------------------------------------
    ' Procedure : ParamValue_Changed
    ' Purpose   : Handles parameter change events.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub ParamValue_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Commits a change from a checkbox, scrollbar, enum combo, string box, heatmap radio or
        ' option button. nParam stays -1 for senders that are not parameter editors, and those
        ' take the heatmap and MarketVision branch below instead.
        Dim nameOfMethodSeri As String = String.Empty
        Dim Tag As Integer
        Dim nScroll As Integer
        Dim nParameter As Single
        Dim nParam As Integer = -1
        Try
            Dim sMessage As String = ""
            Dim sParamValueString As String = ""
            If TypeOf sender Is HScrollBar Then
                'move the scroll value over into the high res value editbox
                Tag = CType(CType(sender, System.Windows.Forms.HScrollBar).Tag, Integer)
                nParam = ParameterIndex(manRangeParam(Tag))
                If moPlottable.ParameterType(nParam) = EldeLin.enuParamType.enuParamTypeFloat Then
                    nParameter = TranslateScrollValue(moPlottable.ParameterDisplayMin(nParam), moPlottable.ParameterDisplayMax(nParam), CType(CType(sender, System.Windows.Forms.HScrollBar).Value, System.Int32), CType(sender, System.Windows.Forms.HScrollBar).Maximum)
                    maoRangeEdit(Tag).Text = Format(nParameter, "0.00")
                Else
                    nParameter = CType(CType(sender, System.Windows.Forms.HScrollBar).Value, System.Int32)
                    maoRangeEdit(Tag).Text = Format(nParameter, "0")
                End If
                maoRangeEdit(Tag).Refresh()
            ElseIf TypeOf sender Is CheckBox Then
                Tag = CType(CType(sender, System.Windows.Forms.CheckBox).Tag, Integer)
                ' CSng of True is -1 in Visual Basic, so a checked box stores -1 and an unchecked
                ' one 0.
                nParameter = CSng(CType(sender, System.Windows.Forms.CheckBox).Checked)
                nParam = ParameterIndex(Tag)
            ElseIf TypeOf sender Is ComboBox Then
                Tag = CType(CType(sender, System.Windows.Forms.ComboBox).Tag, Integer)
                ' The stored number is the selected item's nValue, not its position in the list.
                nParameter = CType(CType(sender, System.Windows.Forms.ComboBox).Items(CType(sender, System.Windows.Forms.ComboBox).SelectedIndex), TypeListItem).nValue
                nParam = ParameterIndex(Tag)
            ElseIf TypeOf sender Is TextBox AndAlso sender IsNot txtMin AndAlso sender IsNot txtMax AndAlso sender IsNot txtIncrement AndAlso _
                    sender IsNot txtMTVLow AndAlso sender IsNot txtMTVHigh AndAlso sender IsNot txtMTVBins AndAlso sender IsNot txtMTVCustomBoundaries Then  'string param
                Tag = CType(CType(sender, System.Windows.Forms.TextBox).Tag, Integer)
                sParamValueString = CType(sender, System.Windows.Forms.TextBox).Text
                nParam = ParameterIndex(Tag)
            End If

            If nParam < 0 Then
                If moPlottable.HeatMap Then
                    ' With radios in one group at most one is checked, and its index becomes
                    ' HeatmapParameterIndex.
                    For Tag = 0 To moPlottable.NumParameters - 1
                        If maoValueRadio(Tag).Checked Then
                            moPlottable.HeatmapParameterIndex = Tag
                        End If
                    Next
                    'min
                    If IsNumeric(Me.txtMin.Text) Then
                        moPlottable.HeatmapParameterMinimum = CType(Me.txtMin.Text, Single)
                    End If
                    'max
                    If IsNumeric(Me.txtMax.Text) Then
                        moPlottable.HeatmapParameterMaximum = CType(Me.txtMax.Text, Single)
                    End If
                    'increment
                    If IsNumeric(Me.txtIncrement.Text) Then
                        moPlottable.HeatmapParameterIncrement = CType(Me.txtIncrement.Text, Single)
                    End If
                ElseIf moPlottable.MarketVision Then
                    ' The first checked option wins. Numeric fields are stored only when IsNumeric
                    ' accepts them; the bin count converts to a whole number and the
                    ' custom-boundaries text is always stored.
                    Dim bTrue As Boolean = True
                    If bTrue = optMTVAutomatic.Checked Then
                        moPlottable.MTVBinMethod = EldeLin.enuMTVisionBinMethod.enuAuto
                    ElseIf bTrue = optMTVEqualBinSize.Checked Then
                        moPlottable.MTVBinMethod = EldeLin.enuMTVisionBinMethod.enuEqualSize
                    ElseIf bTrue = OptMTVCustomBoundaries.Checked Then
                        moPlottable.MTVBinMethod = EldeLin.enuMTVisionBinMethod.enuCustom
                    End If

                    If IsNumeric(Me.txtMTVLow.Text) Then
                        moPlottable.MTVBinMinimum = CType(Me.txtMTVLow.Text, Single)
                    End If
                    If IsNumeric(Me.txtMTVHigh.Text) Then
                        moPlottable.MTVBinMaximum = CType(Me.txtMTVHigh.Text, Single)
                    End If
                    If IsNumeric(Me.txtMTVBins.Text) Then
                        moPlottable.MTVBinNumbers = CType(Me.txtMTVBins.Text, Integer)
                    End If
                    moPlottable.MTVBinCustom = Me.txtMTVCustomBoundaries.Text
                End If
            Else

                ' The value is stored before validation, so a rejected value still stays in the
                ' plottable.
                If moPlottable.ParameterType(nParam) = EldeLin.enuParamType.enuParamTypeString Then
                    moPlottable.ParameterValueString(nParam) = sParamValueString
                Else
                    moPlottable.ParameterValue(nParam) = nParameter
                End If

                ' ValidParameters checks the whole parameter set and returns its text in sMessage.
                ' On failure the label is marked red, the message shown, mbHasErrors set and
                ' ParamChanged not raised.
                If moPlottable.ValidParameters(sMessage) = False Then
                    maoName(Tag).ForeColor = Color.Red
                    fraMessage.ForeColor = Color.Red
                    lblMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                    lblMessage.Text = sMessage
                    mbHasErrors = True

                    Exit Sub
                End If

                ' Resets every label's color using the same skip rule, so nScroll steps through
                ' maoName in shown order.
                For Tag = 0 To moPlottable.NumParameters - 1
                    If TypeOf moPlottable Is EldeLin.CPatternBase Then
                        If DirectCast(moPlottable, EldeLin.CPatternBase).ParameterEditable(Tag) = False Then
                            Continue For
                        End If
                    End If
                    maoName(nScroll).ForeColor = System.Windows.Forms.Control.DefaultForeColor
                    nScroll += 1
                Next
                fraMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                lblMessage.Text = modLocalize.TL("NONE")
                mbHasErrors = False
                ' Raised with the plottable index, after the error state has been cleared.
                RaiseEvent ParamChanged(nParam)
            End If

        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : ParamEditValue_Leave
    ' Purpose   : Handles parameter edit box value changed events.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub ParamEditValue_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Commits a numeric text box when it loses focus, then moves its scrollbar to match. The
        ' index used for ParameterType and ParameterValue is manRangeParam(Tag), the
        ' shown-parameter position.
        Dim nameOfMethodSeri As String = String.Empty
        Dim Tag As Integer
        Dim nScroll As Integer
        Dim nParameter As Integer
        Dim nParamValue As Single
        Try

            Dim sMessage As String = ""
            Dim sParamValue As String = ""
            Dim nScrollValue As Integer
            If TypeOf sender Is TextBox Then
                Tag = CType(CType(sender, System.Windows.Forms.TextBox).Tag, Integer)
                nParameter = manRangeParam(Tag)
                sParamValue = CType(sender, System.Windows.Forms.TextBox).Text
            Else
                Throw New System.NotImplementedException("Parameter type not implemeneted.")
            End If
            Select Case moPlottable.ParameterType(nParameter)
                Case EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat
                    ' Non-numeric text is rejected before anything is stored; the message names
                    ' the parameter, which is not passed through localization.
                    If IsNumeric(sParamValue) = False Then
                        fraMessage.ForeColor = Color.Red
                        lblMessage.Text = "Please enter a valid number for " & moPlottable.ParameterName(nParameter) & "."
                        lblMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                        maoName(nParameter).ForeColor = Color.Red
                        mbHasErrors = True
                        Exit Sub
                    End If
                    nParamValue = Single.Parse(sParamValue)
                Case Else
                    Throw New System.NotImplementedException("Parameter type not implemeneted.")
            End Select


            ' An unchanged value returns without storing, validating or raising ParamChanged, and
            ' leaves any earlier error state as it was.
            If moPlottable.ParameterValue(nParameter) = nParamValue Then
                Exit Sub
            End If
            moPlottable.ParameterValue(nParameter) = nParamValue

            ' The value is already stored, so on failure it stays in the plottable while the
            ' scrollbar keeps its old position.
            If moPlottable.ValidParameters(sMessage) = False Then
                fraMessage.ForeColor = Color.Red
                lblMessage.Text = sMessage
                lblMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                maoName(nParameter).ForeColor = Color.Red
                mbHasErrors = True

                Exit Sub
            End If

            ' The scrollbar is moved with its handler detached; otherwise ParamValue_Changed would
            ' rewrite the text from the bar's rounded position. With range 0.5 to 2.5, a typed
            ' 1.37 maps to position 43.5, rounded to 44, which would read back as 1.38.
            RemoveHandler maoValueRange(Tag).ValueChanged, AddressOf ParamValue_Changed
            If moPlottable.ParameterType(nParameter) = EldeLin.enuParamType.enuParamTypeFloat Then
                nScrollValue = TranslateToScrollValue(moPlottable.ParameterDisplayMin(nParameter), moPlottable.ParameterDisplayMax(nParameter), nParamValue, maoValueRange(Tag).Maximum)
            Else
                nScrollValue = nParamValue
            End If
            ' Out-of-range values pin the bar to an end while the plottable keeps the typed value:
            ' with an integer display range of 1 to 50, typing 80 stores 80 and puts the bar at
            ' 50.
            If nScrollValue < maoValueRange(Tag).Minimum Then
                maoValueRange(Tag).Value = maoValueRange(Tag).Minimum
            ElseIf nScrollValue > maoValueRange(Tag).Maximum Then
                maoValueRange(Tag).Value = maoValueRange(Tag).Maximum
            Else
                maoValueRange(Tag).Value = nScrollValue
            End If
            AddHandler maoValueRange(Tag).ValueChanged, AddressOf ParamValue_Changed

            For Tag = 0 To moPlottable.NumParameters - 1
                If TypeOf moPlottable Is EldeLin.CPatternBase Then
                    If DirectCast(moPlottable, EldeLin.CPatternBase).ParameterEditable(Tag) = False Then
                        Continue For
                    End If
                End If
                maoName(nScroll).ForeColor = System.Windows.Forms.Control.DefaultForeColor
                nScroll += 1
            Next
            fraMessage.ForeColor = System.Windows.Forms.Control.DefaultForeColor
            lblMessage.Text = modLocalize.TL("NONE")
            mbHasErrors = False
            ' Raised with the same index that was written through ParameterValue above.
            RaiseEvent ParamChanged(nParameter)

        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure : txtSymbol_Leave
    ' Purpose   : Handles symbol entry box change event.
    '
    ' Input     : sender - Object - Class Object Generating Event.
    '             e - System.EventArgs - Even Data.
    ' ----------------------------------------------------------------
    '
    Private Sub txtSymbol_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSymbol.Leave
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' Comparison ignores case, so changing abc to ABC does nothing and raises no event.
            If String.Compare(moPlottable.Symbol, Me.txtSymbol.Text, True) = 0 Then
            Else
                ' Any other change is uppercased and stored with empty country and exchange and a
                ' NotSet symbol type, so these details from an earlier symbol are dropped.
                Me.txtSymbol.Text = Me.txtSymbol.Text.ToUpper
                moPlottable.SetSymbol(Me.txtSymbol.Text, "", "", EldeLin.enuSymbolType.enuSymbolTypeNotSet)
                RaiseEvent SymbolChanged()
            End If
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the three heatmap boxes on every text change, including assignments made by
    ''' SetControls, and only updates the message text. Values are stored later by
    ''' ParamValue_Changed on Leave, and mbHasErrors is not touched here.
    ''' </summary>
    Private Sub txtHeatmapParameter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMin.TextChanged, txtMax.TextChanged, txtIncrement.TextChanged

        Dim nameOfMethodSeri As String = String.Empty
        Try
            Dim sError As String = ""

            If moPlottable Is Nothing Then Exit Sub
            If moPlottable.HeatMap = False Then Exit Sub
            ' Captured before checking, so on success only a message that came from these heatmap
            ' checks is cleared; messages from ValidParameters stay.
            Dim bLblMessageContainsHeatmapParameter As Boolean = lblMessage.Text.Contains("Heatmap Parameter")

            ' Checks run in order and the first failure is the one shown.
            If IsNumeric(Me.txtMin.Text) = False Then
                sError = modLocalize.TL("Please enter a valid number for Minimum Heatmap Parameter.")
            End If

            If sError.Length = 0 Then
                If IsNumeric(Me.txtMax.Text) = False Then
                    sError = modLocalize.TL("Please enter a valid number for Maximum Heatmap Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If IsNumeric(Me.txtIncrement.Text) = False Then
                    sError = modLocalize.TL("Please enter a valid number for Increment Heatmap Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If CType(Me.txtMax.Text, Single) <= CType(Me.txtMin.Text, Single) Then
                    sError = modLocalize.TL("Maximum Heatmap Parameter must be greater than Minimum Heatmap Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If CType(Me.txtIncrement.Text, Single) <= 0 Then
                    sError = modLocalize.TL("Increment Heatmap Parameter must be positive.")
                End If
            End If

            If sError.Length = 0 Then
                ' The iteration count is floor((max - min) / increment) and must lie from 1 to
                ' 100: min 5, max 50 and increment 0.5 give 90, which passes; increment 0.4 gives
                ' 112, too many; increment 50 gives 0, too few.
                If Math.Floor((CType(Me.txtMax.Text, Single) - CType(Me.txtMin.Text, Single)) / CType(Me.txtIncrement.Text, Single)) < 1 Then
                    sError = modLocalize.TL("Not enough iterations. Increment Heatmap Parameter is too large.")
                End If
            End If

            If sError.Length = 0 Then
                If Math.Floor((CType(Me.txtMax.Text, Single) - CType(Me.txtMin.Text, Single)) / CType(Me.txtIncrement.Text, Single)) > 100 Then
                    sError = modLocalize.TL("Too many iterations. Increment Heatmap Parameter is too small.")
                End If
            End If

            If sError.Length > 0 Then
                lblMessage.Text = sError
                Exit Sub
            Else
                If bLblMessageContainsHeatmapParameter Then
                    lblMessage.Text = ""
                End If
            End If
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try

    End Sub


    ''' <summary>
    ''' The same message-only validation for the MarketVision boxes. Low must be below high and the
    ''' bin count must lie from 3 to 100. The custom boundaries are checked even when another bin
    ''' method is selected.
    ''' </summary>
    Private Sub txtMTVisionParameter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMTVLow.TextChanged, txtMTVHigh.TextChanged, txtMTVBins.TextChanged, txtMTVCustomBoundaries.TextChanged

        Dim nameOfMethodSeri As String = String.Empty
        Try
            Dim sError As String = ""

            If moPlottable Is Nothing Then Exit Sub
            If moPlottable.MarketVision = False Then Exit Sub
            ' Captured before checking so that only a message from these MarketVision checks is
            ' cleared on success.
            Dim bLblMessageContainsMTVisionParameter As Boolean = lblMessage.Text.Contains("MTVision Parameter")

            If IsNumeric(Me.txtMTVLow.Text) = False Then
                sError = modLocalize.TL("Please enter a valid number for Low Bin MTVision Parameter.")
            End If

            If sError.Length = 0 Then
                If IsNumeric(Me.txtMTVHigh.Text) = False Then
                    sError = modLocalize.TL("Please enter a valid number for High Bin MTVision Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If IsNumeric(Me.txtMTVBins.Text) = False Then
                    sError = modLocalize.TL("Please enter a valid number for Bins MTVision Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If CType(Me.txtMTVHigh.Text, Single) <= CType(Me.txtMTVLow.Text, Single) Then
                    sError = modLocalize.TL("High Bin MTVision Parameter must be greater than Low Bin MTVision Parameter.")
                End If
            End If

            If sError.Length = 0 Then
                If CType(Me.txtMTVBins.Text, Single) <= 2 Then
                    sError = modLocalize.TL("Bins MTVision Parameter must be greater than two.")
                End If
            End If

            If sError.Length = 0 Then
                If CType(Me.txtMTVBins.Text, Single) > 100 Then
                    sError = modLocalize.TL("Bins MTVision Parameter must be less or equal to 100.")
                End If
            End If

            If sError.Length = 0 Then
                Dim sSplit() As String
                ' Boundaries are comma separated, at least two, all numeric and strictly
                ' increasing: 1,2,5 passes, 1,1,3 fails the order check and a single 5 fails the
                ' count.
                sSplit = txtMTVCustomBoundaries.Text.Split(",".ToCharArray)
                If sSplit Is Nothing OrElse sSplit.Length < 2 Then
                    sError = modLocalize.TL("You must specify at least two Custom Boundaries MTVision Parameter, separated by commas.")
                Else
                    Dim fOld As Single
                    For i As Integer = 0 To sSplit.Length - 1
                        If Not IsNumeric(sSplit(i)) Then
                            sError = modLocalize.TL("Custom Boundaries MTVision Parameter must be numeric!")
                            Exit For
                        ElseIf i > 0 Then
                            If CSng(sSplit(i)) <= fOld Then
                                sError = modLocalize.TL("Custom Boundaries MTVision Parameter must be expressed in ascending numerical order!")
                                Exit For
                            End If
                        End If
                        ' Remembers the current boundary for the comparison with the next one; the
                        ' first value is never compared.
                        fOld = CSng(sSplit(i))
                    Next i
                End If
            End If

            If sError.Length > 0 Then
                lblMessage.Text = sError
                Exit Sub
            Else
                If bLblMessageContainsMTVisionParameter Then
                    lblMessage.Text = ""
                End If
            End If
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Linear map from a scroll position to the parameter's display range: value = min + position *
    ''' (max - min) / nMaxValue. With min 0.5, max 2.5 and nMaxValue 100, position 25 gives 1.0.
    ''' </summary>
    Private Function TranslateScrollValue(ByVal fParamMin As Single, _
                                          ByVal fParamMax As Single, _
                                          ByVal nScrollValue As Integer, _
                                          ByVal nMaxValue As Integer) As Single
        '/////////////////////////////////////////////////////////////////
        'ScrollValue is 0 - 100, or 0 - 500 or etc as set by the 
        'scroll control property
        '/////////////////////////////////////////////////////////////////
        Return (fParamMin + (nScrollValue * ((fParamMax - fParamMin) / nMaxValue)))
    End Function

    Private Function TranslateToScrollValue(ByVal fParamMin As Single, _
                                          ByVal fParamMax As Single, _
                                          ByVal fValue As Single, _
                                          ByVal nMaxValue As Integer) As Integer
        '/////////////////////////////////////////////////////////////////
        'ScrollValue is 0 - 100, or 0 - 500 or etc as set by the 
        'scroll control property
        '/////////////////////////////////////////////////////////////////
        If fValue < fParamMin Then fValue = fParamMin
        ' Clamps the value into the range, then scales it to 0 to nMaxValue; the Single result is
        ' rounded on conversion to Integer. With range 0.5 to 2.5 and nMaxValue 100, a value of 3
        ' is clamped to 2.5 and gives 100. SetControls calls it only when max exceeds min.
        If fValue > fParamMax Then fValue = fParamMax
        Return (((fValue - fParamMin) / (fParamMax - fParamMin)) * nMaxValue)
    End Function

    ''' <summary>
    ''' Searches n from 50 to 150 for the first step size (max - min) / n that, rounded to four
    ''' decimals and multiplied by 10^4, is a nonzero multiple of 5 or a multiple of 10. A range of
    ''' 1 stops at once: 1 / 50 = 0.02, giving 200, so 50 is returned. A step that rounds to zero
    ''' also passes, because 0 Mod 10 is 0.
    ''' </summary>
    Private Function CalcBeautifullMaxValue(ByVal fMinParam As Single, ByVal fMaxParam As Single) As Integer
        ' An empty or reversed range gives 0, and no match within 150 gives 100.
        If fMinParam >= fMaxParam Then Return 0
        Dim n As Integer = 50
        While n <= 150
            Dim d As Double = Math.Round((fMaxParam - fMinParam) / n, 4) * (10 ^ 4)
            If (d <> 0 And (d Mod 5) = 0) Or (d Mod 10 = 0) Then
                Return n
            End If
            n += 1
        End While
        Return 100
    End Function
#End Region

    Private Sub optAlignHigherTimeframes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAlignHigherTimeframes.CheckedChanged
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' Ignored while SetControls loads values. Selecting one option also raises
            ' CheckedChanged for the option being cleared, so only the newly checked one acts.
            If mbSettingControls Then Exit Sub
            If Not optAlignHigherTimeframes.Checked Then Exit Sub
            moPlottable.SetTimeframeMethod(EldeLin.enuHigherTimeframesMethod.enuAlign)
            RaiseEvent SymbolChanged()
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    Private Sub optUsePreviousFullBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUsePreviousFullBar.CheckedChanged
        Dim nameOfMethodSeri As String = String.Empty
        Try
            ' Same rules as the alignment option: skipped during loading and on unchecking.
            If mbSettingControls Then Exit Sub
            If Not optUsePreviousFullBar.Checked Then Exit Sub
            moPlottable.SetTimeframeMethod(EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar)
            RaiseEvent SymbolChanged()
        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

    Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTimeframe.SelectedIndexChanged
        Dim nameOfMethodSeri As String = String.Empty
        Dim bOldColor As Boolean
        Dim bUnavailableDataPeriodicity As Boolean
        Try
            bOldColor = False

            ' List index k maps to timeframe 3 - k, so index 1 stores +2 and index 5 stores -2.
            moPlottable.SetTimeframe(3 - cmbTimeframe.SelectedIndex)
            ' bOldColor ends up True when the higher-timeframe options should be disabled: always
            ' for timeframe 0, and for negative timeframes unless the server call returns True.
            ' For any nonzero timeframe where the call returns True, bUnavailableDataPeriodicity
            ' decides instead.
            bOldColor = moPlottable.Timeframe <= 0
            'testing your timeframes
            If moPlottable.Timeframe <> 0 Then
                If EldeLin.modMain.goIDataServer.GetUpperLowerTimeframe(mnChartPeriodicity, mnChartCompression, moPlottable.Timeframe, Nothing, Nothing, Nothing, Nothing, Nothing, bUnavailableDataPeriodicity) Then
                    bOldColor = bUnavailableDataPeriodicity
                End If
            End If
            ' MarketVision plottables always keep the options enabled.
            bOldColor = bOldColor AndAlso Not moPlottable.MarketVision
            Me.optAlignHigherTimeframes.Enabled = Not bOldColor
            Me.optUsePreviousFullBar.Enabled = Not bOldColor
            Me.fraHigherTimeframes.Enabled = Not bOldColor

            ' Enablement is updated even during loading, but SymbolChanged is raised only for user
            ' changes.
            If mbSettingControls Then Exit Sub
            RaiseEvent SymbolChanged()

        Catch xx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nameOfMethodSeri)
            modOTError.LogError(xx, Err.Number, Err.Description, xx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nameOfMethodSeri, True)
        End Try
    End Sub

End Class
