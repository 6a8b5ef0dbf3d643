' Opens the plottable settings dialog, the settings control, the timeframe combo and the about box
' as a host would, then checks what they show. A nested indicator gives the dialog two parameters
' with display ranges to edit, and a subclass swaps the first one for a boolean switch. Forms are
' shown and their messages pumped before the checks, so load and layout code has run. Protected
' handlers are reached through reflection.
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The plottable settings dialog and the controls, opened as the host opens them (under xvfb).
''' </summary>
Public Class FormTests

    ''' <summary>A two-parameter indicator for the dialog to edit.</summary>
    Private Class CTestIndicator
        Inherits CIndicatorBase

        ''' <summary>
        ''' The Initialize calls set up three things: one plotted line, two parameters with defaults
        ''' 14 and 2, and the display ranges 0..200 and 2..10 that the settings control maps onto
        ''' its scroll bars.
        ''' </summary>
        Public Sub New()
            InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
            InitializeDescription("Test Average", "TA", "An average for the settings dialog")
            InitializeDisplaySettings(1, New String() {"Average"}, New Color() {Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
            InitializeParameters(2, New String() {"Periods", "Factor"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {14, 2})
            InitializeParameterDisplaySettings(New Single() {0, 2}, New Single() {200, 10}, New Boolean() {False, False})
        End Sub

        ''' <summary>
        ''' Returns False, so the indicator offers no entry filter; the dialog only needs an
        ''' indicator to edit.
        ''' </summary>
        Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Left empty because nothing in these tests draws the indicator.
        ''' </summary>
        Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        End Sub
    End Class

    <Fact>
    Public Sub PlottableDialogOpensForAnIndicator()
        Dim oIndicator As New CTestIndicator()
        Using oForm As New frmPlottable()
            ' Initialize runs before Show, so the dialog is built from the indicator's parameters;
            ' the list of other plottables passed in is empty.
            oForm.Initialize(oIndicator, enuPeriodicity.enuPeriodDaily, 1, True, False, True, New SortedList(Of String, CPlottableBase))
            oForm.Show()
            ' Pumps the messages queued by Show, so Visible, Text and Height describe a window
            ' that has really loaded.
            Application.DoEvents()
            Assert.True(oForm.Visible)
            Assert.Equal("Edit Indicator Properties", oForm.Text)
            Assert.True(oForm.Height > 0)
            oForm.Close()
        End Using
    End Sub

    ''' <summary>The test indicator with a switch before its factor.</summary>
    Private Class CSwitchIndicator
        Inherits CTestIndicator
        ''' <summary>
        ''' The base constructor runs first with its two parameters, and these calls then replace
        ''' them. The boolean "Smooth" comes before "Factor", with display ranges 0..1 and 2..10.
        ''' </summary>
        Public Sub New()
            InitializeParameters(2, New String() {"Smooth", "Factor"}, New enuParamType() {enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeFloat}, New Single() {0, 2})
            InitializeParameterDisplaySettings(New Single() {0, 2}, New Single() {1, 10}, New Boolean() {False, False})
        End Sub
    End Class

    <Fact>
    Public Sub TypedFactorAfterASwitchMovesItsBarToItsPlaceInTheRange()
        Using oSettings As New ctlPlottableSettings()
            oSettings.Initialize(New CSwitchIndicator(), enuPeriodicity.enuPeriodDaily, 1)
            ' Controls.Find with True also searches nested containers; taking item 0 relies on the
            ' frame being there.
            Dim oFrame As Control = oSettings.Controls.Find("fraParameters", True)(0)
            ' Takes the first text box whose Tag holds an Integer; with the boolean first, that
            ' box is taken to be the factor's.
            Dim oBox As TextBox = oFrame.Controls.OfType(Of TextBox)().First(Function(o) TypeOf o.Tag Is Integer)
            oBox.Text = "6"
            ' OnLeave is protected, so it is called through reflection to run the code that
            ' commits typed text, as moving focus away would.
            GetType(TextBox).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oBox, {EventArgs.Empty})
            ' 6 lies half way along the factor's display range 2..10, on a bar of 0..100.
            Assert.Equal(50, oFrame.Controls.OfType(Of HScrollBar)().Single().Value)
        End Using
    End Sub

    <Fact>
    Public Sub TimeframePickerListsPeriodsAndReportsTheChosenOne()
        ' The combo sits on a shown form, so it has a window handle and its items and text behave
        ' as they do on screen.
        Using oForm As New Form()
            Dim oCombo As New ctlCmbPC()
            oForm.Controls.Add(oCombo)
            oForm.Show()
            oCombo.ResetCollection()
            ' Three periods are added: 100 ticks, 5 minutes and daily. With ShowAll set, all three
            ' are listed, which gives the count of 3.
            oCombo.AddALLPCs(New CPeriod() {New CPeriod(enuPeriodicity.enuPeriodTicks, 100), New CPeriod(enuPeriodicity.enuPeriodMinutes, 5), New CPeriod(enuPeriodicity.enuPeriodDaily, 1)})
            oCombo.ShowAll = True
            ' Selects daily with a compression of 1, which the combo shows as "DAILY".
            oCombo.Init(enuPeriodicity.enuPeriodDaily, 1)
            Assert.Equal(3, oCombo.Items.Count)
            Assert.Equal("DAILY", oCombo.Text)

            Dim oChosen As ctlCmbPC.ClickEventArgs = Nothing
            ' The handler keeps the event arguments; setting SelectedIndex raises the event at
            ' once, so oChosen is filled before the asserts read it.
            AddHandler oCombo.SelectedIndexChanged, Sub(sender, e) oChosen = e
            oCombo.SelectedIndex = oCombo.Items.IndexOf("5 MINUTES")
            Assert.Equal(enuPeriodicity.enuPeriodMinutes, oChosen.nPeriodicity)
            Assert.Equal(5S, oChosen.nCompression)
            Assert.Equal(enuPeriodicity.enuPeriodMinutes, oCombo.Periodicity)
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TimeframePickerShowsPeriodsNotAnalyzedOnlyWithShowAll()
        ' A period added with False is kept but left off the list until ShowAll is set. The list
        ' then holds both periods, "5 MINUTES" ahead of "DAILY".
        Using oCombo As New ctlCmbPC()
            oCombo.ResetCollection()
            oCombo.Add(New CPeriod(enuPeriodicity.enuPeriodDaily, 1), True)
            oCombo.Add(New CPeriod(enuPeriodicity.enuPeriodMinutes, 5), False)
            Assert.Equal({"DAILY"}, oCombo.Items.Cast(Of String)())
            oCombo.ShowAll = True
            Assert.Equal({"5 MINUTES", "DAILY"}, oCombo.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheEditionAndRelease()
        ' The about box is given a global settings object if no earlier test has made one.
        If goGlobals Is Nothing Then goGlobals = New CGlobals()
        Dim oAbout As New frmAbout()
        Dim sEdition As String = Nothing, sRelease As String = Nothing
        ' The labels are read in Shown, once the form has filled them. Closing the form there lets
        ' Display return even if it shows the box modally.
        AddHandler oAbout.Shown, Sub()
                                     sEdition = oAbout.Controls("lblEdition").Text
                                     sRelease = oAbout.Controls("lblReleaseNum").Text
                                     oAbout.Close()
                                 End Sub
        oAbout.Display("Professional")
        Assert.Equal("Professional", sEdition)
        Assert.StartsWith("Release ", sRelease)
    End Sub

    <Fact>
    Public Sub ControlsOpenInAForm()
        ' All six controls go on one shown form to check that each one can be created, laid out
        ' and made visible. The owner-drawn list then takes a text item and a line item.
        Using oForm As New Form()
            Dim oCombo As New ctlCmbPC()
            Dim oCommissions As New ctlCommissions()
            Dim oList As New ctlListBoxOwnerDrawn()
            Dim oHistogram As New ctlHistogramPlot()
            Dim oCurve As New ctlCurvePlot()
            Dim oDropDown As New ctlDropDownButton()
            oForm.Controls.AddRange(New Control() {oCombo, oCommissions, oList, oHistogram, oCurve, oDropDown})
            oForm.Show()
            Application.DoEvents()
            oList.Add("Symbol", "ABC")
            oList.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            Assert.True(oCombo.Visible And oCommissions.Visible And oList.Visible And oHistogram.Visible And oCurve.Visible And oDropDown.Visible)
            oForm.Close()
        End Using
    End Sub

End Class
