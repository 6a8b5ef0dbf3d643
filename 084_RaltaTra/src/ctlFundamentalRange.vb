''' <summary>
''' The range editor of a fundamental criteria rule (frmFundamentalRuleEditor): the field, a lower and/or an upper bound
''' (which of them are on sets the rule type), whether the values are percentages, and whether each change updates the
''' rule at once. Any change raises CriteriaRuleChanged.
''' </summary>
Public Class ctlFundamentalRange
    Inherits UserControl

    ''' <summary>
    ''' Raised for changes to the bounds, their check boxes and the percent box, but not while the
    ''' rule is being loaded. Changing the instant-update box does not raise it.
    ''' </summary>
    Public Event CriteriaRuleChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private ReadOnly lblField As New Label
    Private WithEvents chkLower As New CheckBox
    Private WithEvents chkUpper As New CheckBox
    Private WithEvents numLower As New NumericUpDown
    Private WithEvents numUpper As New NumericUpDown
    Private WithEvents chkPercent As New CheckBox
    Private WithEvents chkInstant As New CheckBox
    Private msFieldShortName As String = ""
    Private msFieldDisplayName As String = ""
    ''' <summary>
    ''' True while Initialize or LoadCriteriaRule write to the controls. OnChanged then skips the
    ''' event, so loading a rule does not report it as changed.
    ''' </summary>
    Private mbLoading As Boolean

    Public Sub New()
        lblField.SetBounds(8, 8, 340, 20)
        chkLower.SetBounds(8, 40, 120, 22) : chkLower.Text = TL("Greater than")
        numLower.SetBounds(140, 40, 140, 22)
        chkUpper.SetBounds(8, 72, 120, 22) : chkUpper.Text = TL("Less than")
        numUpper.SetBounds(140, 72, 140, 22)
        chkPercent.SetBounds(8, 112, 200, 22) : chkPercent.Text = TL("Values in percent")
        chkInstant.SetBounds(8, 144, 200, 22) : chkInstant.Text = TL("Instant rule update")
        ' Both number boxes take the full Decimal range. With NumericUpDown's default range of 0
        ' to 100, a loaded bound such as -5 or 250 would throw when it is assigned to Value.
        For Each oNum As NumericUpDown In New NumericUpDown() {numLower, numUpper}
            oNum.DecimalPlaces = 2
            oNum.Minimum = Decimal.MinValue
            oNum.Maximum = Decimal.MaxValue
        Next
        Controls.AddRange(New Control() {lblField, chkLower, numLower, chkUpper, numUpper, chkPercent, chkInstant})
        ' Checking both boxes here also runs OnChanged, so both number boxes start enabled.
        CriteriaRuleType = Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeBoth
    End Sub

    ''' <summary>
    ''' Resets to both bounds on at 0 without raising CriteriaRuleChanged.
    ''' </summary>
    Public Sub Initialize()
        mbLoading = True
        chkLower.Checked = True
        chkUpper.Checked = True
        numLower.Value = 0
        numUpper.Value = 0
        mbLoading = False
    End Sub

    ''' <summary>
    ''' The Finally clears mbLoading even if reading the rule throws. A rule type other than the
    ''' three fundamental ranges, such as a blank rule, leaves the check boxes as they were. Percent
    ''' mode is on when either the caller or the rule asks for it.
    ''' </summary>
    Public Sub LoadCriteriaRule(ByVal oCriteriaRule As CCriteriaRule, ByVal bUsingPercent As Boolean)
        mbLoading = True
        Try
            msFieldShortName = oCriteriaRule.FieldShortName
            msFieldDisplayName = oCriteriaRule.FieldDisplayName
            lblField.Text = msFieldDisplayName
            If oCriteriaRule.CriteriaRuleType = Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeLowerOnly OrElse _
               oCriteriaRule.CriteriaRuleType = Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeUpperOnly OrElse _
               oCriteriaRule.CriteriaRuleType = Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeBoth Then
                CriteriaRuleType = oCriteriaRule.CriteriaRuleType
            End If
            LowerValue = oCriteriaRule.LowerValue
            UpperValue = oCriteriaRule.UpperValue
            chkPercent.Checked = bUsingPercent OrElse oCriteriaRule.IsUsingPercentage
        Finally
            mbLoading = False
        End Try
    End Sub

    Public Property CriteriaRuleType() As Editor.Enums.enuCriteriaRuleType
        Get
            ' Both boxes checked gives Both, and only the upper box gives UpperOnly. Every other
            ' case gives LowerOnly, including when neither box is checked.
            If chkLower.Checked AndAlso chkUpper.Checked Then Return Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeBoth
            If chkUpper.Checked Then Return Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeUpperOnly
            Return Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeLowerOnly
        End Get
        Set(ByVal value As Editor.Enums.enuCriteriaRuleType)
            ' Any value except UpperOnly checks the lower box, and any value except LowerOnly
            ' checks the upper box, so Both or any other value checks both.
            chkLower.Checked = (value <> Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeUpperOnly)
            chkUpper.Checked = (value <> Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeLowerOnly)
        End Set
    End Property

    Public ReadOnly Property FieldShortName() As String
        Get
            Return msFieldShortName
        End Get
    End Property

    Public ReadOnly Property FieldDisplayName() As String
        Get
            Return msFieldDisplayName
        End Get
    End Property

    ''' <summary>
    ''' The value is kept even while its box is unchecked. CriteriaRuleType tells whether it
    ''' applies.
    ''' </summary>
    Public Property LowerValue() As Decimal
        Get
            Return numLower.Value
        End Get
        Set(ByVal value As Decimal)
            numLower.Value = value
        End Set
    End Property

    Public Property UpperValue() As Decimal
        Get
            Return numUpper.Value
        End Get
        Set(ByVal value As Decimal)
            numUpper.Value = value
        End Set
    End Property

    Public ReadOnly Property IsUsingPercentages() As Boolean
        Get
            Return chkPercent.Checked
        End Get
    End Property

    Public Property IsInstantRuleUpdateOn() As Boolean
        Get
            Return chkInstant.Checked
        End Get
        Set(ByVal value As Boolean)
            chkInstant.Checked = value
        End Set
    End Property

    Public Property ShowInstantRuleUpdate() As Boolean
        Get
            Return chkInstant.Visible
        End Get
        Set(ByVal value As Boolean)
            chkInstant.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Each number box is enabled or disabled with its check box on every change, even while
    ''' loading, so the enabled state always follows the loaded rule type.
    ''' </summary>
    Private Sub OnChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkLower.CheckedChanged, chkUpper.CheckedChanged, _
            numLower.ValueChanged, numUpper.ValueChanged, chkPercent.CheckedChanged
        numLower.Enabled = chkLower.Checked
        numUpper.Enabled = chkUpper.Checked
        If Not mbLoading Then RaiseEvent CriteriaRuleChanged(Me, EventArgs.Empty)
    End Sub
End Class

''' <summary>The range finder panel ctlLanraFen declares; no code of the scan control places or uses it.</summary>
Public Class ctlRangeFinder
    Inherits UserControl
End Class
