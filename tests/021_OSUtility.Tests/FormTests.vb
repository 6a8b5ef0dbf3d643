Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The plottable settings dialog and the controls, opened as the host opens them (under xvfb).
''' </summary>
Public Class FormTests

    ''' <summary>A two-parameter indicator for the dialog to edit.</summary>
    Private Class CTestIndicator
        Inherits CIndicatorBase

        Public Sub New()
            InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
            InitializeDescription("Test Average", "TA", "An average for the settings dialog")
            InitializeDisplaySettings(1, New String() {"Average"}, New Color() {Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
            InitializeParameters(2, New String() {"Periods", "Factor"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {14, 2})
            InitializeParameterDisplaySettings(New Single() {0, 2}, New Single() {200, 10}, New Boolean() {False, False})
        End Sub

        Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
            Return False
        End Function

        Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        End Sub
    End Class

    <Fact>
    Public Sub PlottableDialogOpensForAnIndicator()
        Dim oIndicator As New CTestIndicator()
        Using oForm As New frmPlottable()
            oForm.Initialize(oIndicator, enuPeriodicity.enuPeriodDaily, 1, True, False, True, New SortedList(Of String, CPlottableBase))
            oForm.Show()
            Application.DoEvents()
            Assert.True(oForm.Visible)
            Assert.Equal("Edit Indicator Properties", oForm.Text)
            Assert.True(oForm.Height > 0)
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ControlsOpenInAForm()
        Using oForm As New Form()
            Dim oCombo As New ctlCmbPC()
            Dim oCommissions As New ctlCommissions()
            Dim oList As New ctlListBoxOwnerDrawn()
            Dim oHistogram As New ctlHistogramPlot()
            oForm.Controls.AddRange(New Control() {oCombo, oCommissions, oList, oHistogram})
            oForm.Show()
            Application.DoEvents()
            oList.Add("Symbol", "ABC")
            oList.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            Assert.True(oCombo.Visible And oCommissions.Visible And oList.Visible And oHistogram.Visible)
            oForm.Close()
        End Using
    End Sub

End Class
