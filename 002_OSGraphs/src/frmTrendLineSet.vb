' The form is a properties dialog for one chart drawing. It edits line style, width and colour,
' the alert flag and the eights and reward-risk options, then writes the result back to the
' drawing and its picture. Initialize stores the graph and picture and calls ReadSettings, which
' loads the values from the graph and shows, hides and sizes controls by graph type. OK and Apply
' run WriteSettings, which validates through CheckInput, copies the controls into the graph with
' SetGraphSettings, and compares the graph's serialized settings before and after; only a real
' change calls GraphChange and Refresh on the picture. Set As Default applies the same controls to
' a new object of the matching class and stores its settings as the picture's default for that
' type.
Imports System.Runtime.InteropServices
Imports EldeLin

Friend Class frmTrendLineSet
    Inherits frmBase

    ''' <summary>
    ''' The drawing being edited, set by Initialize; ReadSettings, CheckInput, TranslateForm and the
    ''' button handlers all dereference it, so Initialize must run before any of them.
    ''' </summary>
    Private moGraph As IOTGraph
    ''' <summary>
    ''' The picture that owns the graph; it is told about a change through GraphChange and Refresh,
    ''' and it receives defaults from Set As Default.
    ''' </summary>
    Private moPicture As IOTPicture
    ''' <summary>
    ''' True only when the last completed WriteSettings found the graph's serialized settings
    ''' different from before; exposed through SettingsChanged.
    ''' </summary>
    Private mbSettingsChanged As Boolean

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' The item order is significant because ReadSettings and SetGraphSettings map the Style
        ' property straight to SelectedIndex: 0 is Solid and 4 is Dash Dot Dot.
        cboStyle.Items.Add("Solid")
        cboStyle.Items.Add("Dash")
        cboStyle.Items.Add("Dot")
        cboStyle.Items.Add("Dash Dot")
        cboStyle.Items.Add("Dash Dot Dot")
        cboStyle.SelectedIndex = 0

        ' RGB packs red into the low byte (0x00BBGGRR), so RGB(0, 0, 255) is &HFF0000, which
        ' FromOle reads as blue; this is shown until ReadSettings loads the graph's colour.
        txtColor.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 255))
        mbSettingsChanged = False
    End Sub

    Protected Overrides Sub InitializeNSComponents()
    End Sub
    ''' <summary>
    ''' Reads moGraph.Type, so moGraph must already be set when this runs; while it is Nothing the
    ''' access throws.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        'Translate text
        fraLine.Text = TL("Line Properties")
        lblColor.Text = TL("Color:")
        cmdChangeColor.Text = TL("&Change...")
        lblWidth.Text = TL("&Width:")
        chkAlert.Text = TL("A&lert Line")
        lblStyle.Text = TL("&Style:")

        ' The shared frame and its field label take reward-risk captions for reward-risk graphs,
        ' and every other type gets the eights wording.
        If moGraph.Type = enuGraphType.enuGraphTypeRewardRisk Then
            fraEights.Text = TL("Reward Risk Properties")
            lblDivideBy.Text = TL("&Reward Risk Ratio:")
        Else
            fraEights.Text = TL("Eights Properties")
            lblDivideBy.Text = TL("&Divide By:")
        End If

        chkPriceLabels.Text = TL("Show &Price Labels")
        optExtendLinesToLastBar.Text = TL("&Extend Lines to Last Bar")
        optExtendLinesBy.Text = TL("E&xtend Lines By")
        lblBars.Text = TL("bars")

        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        cmdApply.Text = TL("Appl&y")
        cmdSetAsDefault.Text = TL("Set As &Default")

    End Sub

    ''' <summary>
    ''' Lets the caller find out, after the dialog has closed, whether OK or Apply actually altered
    ''' the graph.
    ''' </summary>
    Public ReadOnly Property SettingsChanged() As Boolean
        Get
            SettingsChanged = mbSettingsChanged
        End Get
    End Property
    ''' <summary>
    ''' The flag is cleared after ReadSettings, so loading the controls never counts as a change.
    ''' </summary>
    Public Sub Initialize(ByRef oGraph As IOTGraph, ByRef oPicture As IOTPicture)
        moGraph = oGraph
        moPicture = oPicture
        ReadSettings()
        mbSettingsChanged = False
    End Sub

    ''' <summary>
    ''' The first block loads the line properties common to all types. The Select then shows,
    ''' enables and fills the type-specific controls and resizes the frames and the form to fit.
    ''' </summary>
    Private Sub ReadSettings()
        If moGraph.Type = enuGraphType.enuGraphTypeOther Or moGraph.Type = enuGraphType.enuGraphTypeOther Then
            ' Only the low 24 bits go to FromOle, which drops the top byte that SetGraphSettings
            ' forces to &HFF on write; for example &HFF0000FF becomes &H0000FF, pure red.
            txtColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(TrendVectorProperty.LineColor)) And &HFFFFFF)
            ' The stored style is used directly as the combo index, so it must be 0 to 4; any
            ' other value makes SelectedIndex throw ArgumentOutOfRangeException.
            cboStyle.SelectedIndex = moGraph.GetProperties(TrendVectorProperty.Style)
            UdLineWidth.Value = CDec(moGraph.GetProperties(TrendVectorProperty.LineWidth))
            ' The slash and divisor labels together display the "ratio / 1" form and are shown
            ' only for reward-risk graphs.
            lblSlash.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
            lblDivisor.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
        ElseIf moGraph.Type = enuGraphType.enuGraphTypeCycleLines Then
            txtColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(TrendVectorProperty.LineColor)) And &HFFFFFF)
            cboStyle.SelectedIndex = moGraph.GetProperties(TrendVectorProperty.Style)
            UdLineWidth.Value = CDec(moGraph.GetProperties(TrendVectorProperty.LineWidth))
            lblSlash.Visible = False
            lblDivisor.Visible = False
        Else
            'TrendVectorProperty.Style = 100
            'TrendVectorProperty.LineWidth = 101
            'TrendVectorProperty.LineColor = 102
            txtColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(TrendVectorProperty.LineColor)) And &HFFFFFF)
            cboStyle.SelectedIndex = moGraph.GetProperties(TrendVectorProperty.Style)
            UdLineWidth.Value = CDec(moGraph.GetProperties(TrendVectorProperty.LineWidth))
            lblSlash.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
            lblDivisor.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
        End If


        ' IIf yields 1 for True and 0 for False, which match CheckState.Checked and
        ' CheckState.Unchecked.
        chkShowAccrossTimeframes.CheckState = CInt(IIf(moGraph.GetProperties(enuGraphProp.enuGraphPropShowAcrossAllTimeframes), 1, 0))

        ' Select Case runs only the first Case that lists the type, so a type named again further
        ' down is handled by the earliest branch. Chart reaches an empty branch and keeps the
        ' designer layout.
        Select Case moGraph.Type
            Case enuGraphType.enuGraphTypeEights, enuGraphType.enuGraphTypeFibonacciRetracement
                chkAlert.Visible = False
                ' Eights and Fibonacci retracement share this branch; the divide-by field is
                ' enabled and visible only for Eights.
                lblDivideBy.Enabled = (moGraph.Type = enuGraphType.enuGraphTypeEights)
                txtDivideBy.Enabled = (moGraph.Type = enuGraphType.enuGraphTypeEights)
                txtNumExtendBars.Text = CStr(moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropWidth))
                optExtendLinesToLastBar.Checked = moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropExtendLines)
                optExtendLinesBy.Checked = Not optExtendLinesToLastBar.Checked
                chkPriceLabels.CheckState = CInt(IIf(moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropPriceLabels), 1, 0))

                fraEights.Visible = True
                lblDivideBy.Visible = (moGraph.Type = enuGraphType.enuGraphTypeEights)
                txtDivideBy.Visible = (moGraph.Type = enuGraphType.enuGraphTypeEights)
                optAbsValues.Visible = True
                optPercentage.Visible = True
                ' Each option is checked only when the property read under its scale key equals
                ' the given number; if neither matches, neither option is checked. Both options
                ' are enabled only while price labels are on, the same rule the checkbox handler
                ' applies.
                optAbsValues.Checked = (CInt(moGraph.GetProperties(CDrawEights.enuScaleType.enuScaleTypeAbsValue)) = 11)
                optPercentage.Checked = (CInt(moGraph.GetProperties(CDrawEights.enuScaleType.enuScaleTypePercentage)) = 12)
                optAbsValues.Enabled = chkPriceLabels.CheckState = 1
                optPercentage.Enabled = chkPriceLabels.CheckState = 1

                ' fraExtn ends 10 units below the divide-by label: below its top for Fibonacci,
                ' where the label is hidden, and below its bottom for Eights. With Top 60 and
                ' Height 20 that gives 70 or 90. The outer frame and the form are then grown to
                ' enclose it.
                If moGraph.Type <> enuGraphType.enuGraphTypeEights Then
                    fraExtn.Height = lblDivideBy.Top + 10
                Else
                    fraExtn.Height = lblDivideBy.Top + lblDivideBy.Height + 10
                End If
                fraEights.Height = fraExtn.Top + fraExtn.Height + 10
                Me.Height = Me.Top + fraEights.Top + fraEights.Height + 20

            ' Plain line types hide the eights frame and shrink the form to end 10 units below the
            ' frame's top, and they are the only types whose alert checkbox is shown and loaded.
            Case enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeLine
                lblDivideBy.Visible = False
                txtDivideBy.Visible = False
                fraEights.Visible = False
                Me.Height = Me.Top + fraEights.Top + 10
                chkAlert.Visible = True
                chkAlert.Enabled = True
                chkAlert.CheckState = CInt(IIf(moGraph.GetProperties(TrendVectorProperty.Alerts), 1, 0))

            Case enuGraphType.enuGraphTypeOther, _
             enuGraphType.enuGraphTypeOther, _
             enuGraphType.enuGraphTypeRectangle, _
             enuGraphType.enuGraphTypeEllipse, _
             enuGraphType.enuGraphTypeRegressionChannel, _
             enuGraphType.enuGraphTypeSegment, _
             enuGraphType.enuGraphTypeCycleLines, _
             enuGraphType.enuGraphTypeFibonacciArc, _
             enuGraphType.enuGraphTypeGannFan, _
             enuGraphType.enuGraphTypeArc, _
             enuGraphType.enuGraphTypeOther, _
             enuGraphType.enuGraphTypeOther, _
             enuGraphType.enuGraphTypeGannFan, _
             enuGraphType.enuGraphTypeGannFan, _
             enuGraphType.enuGraphTypeFibonacciArc, _
             enuGraphType.enuGraphTypeFibonacciArc, _
             enuGraphType.enuGraphTypeGannFan

                ' Shapes, arcs, fans and channels get the same shrunken layout with no alert
                ' option.
                lblDivideBy.Visible = False
                txtDivideBy.Visible = False
                fraEights.Visible = False
                Me.Height = Me.Top + fraEights.Top + 10
                chkAlert.Visible = False

            Case enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeSupport, enuGraphType.enuGraphTypeVLine, enuGraphType.enuGraphTypeText
                lblDivideBy.Visible = False
                txtDivideBy.Visible = False
                fraEights.Visible = False
                Me.Height = Me.Top + fraEights.Top + 10
                chkAlert.Visible = False
                ' Support and vertical lines also lose Set As Default, because
                ' cmdSetAsDefault_Click has no class for them; Text keeps the button.
                cmdSetAsDefault.Visible = ((moGraph.Type <> enuGraphType.enuGraphTypeSupport) And (moGraph.Type <> enuGraphType.enuGraphTypeVLine))

            ' Reward-risk reuses the eights frame, with the divide-by box holding the ratio, shown
            ' as "ratio / 1" because lblDivisor is fixed to "1".
            Case enuGraphType.enuGraphTypeRewardRisk
                chkAlert.Visible = False
                lblDivideBy.Enabled = moGraph.Type = enuGraphType.enuGraphTypeRewardRisk
                txtDivideBy.Enabled = moGraph.Type = enuGraphType.enuGraphTypeRewardRisk
                lblSlash.Enabled = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
                lblDivisor.Enabled = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
                lblDivideBy.Text = TL("Reward Risk Ratio")
                txtNumExtendBars.Text = CStr(moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropWidth))
                optExtendLinesToLastBar.Checked = moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropExtendLines)
                optExtendLinesBy.Checked = Not optExtendLinesToLastBar.Checked
                chkPriceLabels.CheckState = CInt(IIf(moGraph.GetProperties(CDrawEights.enuEightsProp.enuEightsPropPriceLabels), 1, 0))
                optAbsValues.Visible = True
                optPercentage.Visible = True
                optAbsValues.Checked = (CInt(moGraph.GetProperties(CDrawEights.enuScaleType.enuScaleTypeAbsValue)) = 11)
                optPercentage.Checked = (CInt(moGraph.GetProperties(CDrawEights.enuScaleType.enuScaleTypePercentage)) = 12)
                optAbsValues.Enabled = chkPriceLabels.CheckState = 1
                optPercentage.Enabled = chkPriceLabels.CheckState = 1
                fraEights.Visible = True
                fraEights.Text = TL("Reward Risk Properties")
                lblDivideBy.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
                txtDivideBy.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)

                txtDivideBy.Visible = (moGraph.Type = enuGraphType.enuGraphTypeRewardRisk)
                txtDivideBy.Text = CStr(moGraph.GetProperties(CDrawRewardRisk.enuRewardRiskProp.enuRewardRiskPropRatio))
                lblDivisor.Text = "1"

                ' The same sizing as Eights; here the label is always visible, so its bottom is
                ' used.
                fraExtn.Height = lblDivideBy.Top + lblDivideBy.Height + 10
                fraEights.Height = fraExtn.Top + fraExtn.Height + 10
                Me.Height = Me.Top + fraEights.Top + fraEights.Height + 20

            Case enuGraphType.enuGraphTypeChart
        End Select
    End Sub


    ''' <summary>
    ''' The method returns early, leaving the flag untouched, when validation fails; otherwise it
    ''' writes the controls into moGraph and recomputes mbSettingsChanged.
    ''' </summary>
    Private Sub WriteSettings()
        Dim vOldSettings As Object
        Dim vNewSettings As Object
        Dim btOldSettings() As Byte
        Dim btNewSettings() As Byte
        Dim i As Integer

        If Not CheckInput() Then
            Exit Sub
        End If

        ' The snapshot is taken before writing, so the comparison catches any byte
        ' SetGraphSettings alters, including properties this form does not display.
        vOldSettings = moGraph.GetSettings()

        SetGraphSettings(moGraph)

        vNewSettings = moGraph.GetSettings()
        mbSettingsChanged = False

        ' Assigning the Object results to Byte arrays requires GetSettings to return a byte array.
        btOldSettings = vOldSettings
        btNewSettings = vNewSettings

        ' With equal upper bounds the loop stops at the first differing byte. If both have UBound
        ' 39 and byte 7 differs, the flag is True after 8 iterations; UBound 39 against 40 gives
        ' True at once. Identical arrays leave it False from the reset above.
        If UBound(btNewSettings) = UBound(btOldSettings) Then
            For i = 0 To UBound(btOldSettings)
                If btNewSettings(i) <> btOldSettings(i) Then
                    mbSettingsChanged = True
                    Exit For
                End If
            Next i
        Else
            mbSettingsChanged = True
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sStack As String = String.Empty

        Try
            With moPicture
                With moGraph
                    If Not CheckInput() Then Exit Sub
                    WriteSettings()

                    ' The form closes before the picture is updated; moGraph and moPicture are
                    ' still held, so GraphChange and Refresh run after Close.
                    Me.Close()
                    If mbSettingsChanged = True Then
                        moPicture.GraphChange(moGraph)
                        moPicture.Refresh()
                    End If

                End With
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            ' The When filter runs before the stack unwinds, so GetExceptionPointers still
            ' describes the failing point. FilterNativeException decides whether this handler
            ' catches; if it returns False, the exception propagates. sStack, as the filter left
            ' it, is appended to the logged trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sStack As String = String.Empty

        Try
            Me.Close()

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Apply keeps the form open. Each click compares against the graph as it stood just before
    ''' that click, so a second Apply with nothing changed does not refresh the picture.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        Dim sStack As String = String.Empty

        Try
            WriteSettings()

            If mbSettingsChanged = True Then
                moPicture.GraphChange(moGraph)
                moPicture.Refresh()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The defaults are built on a new object rather than on moGraph, so the edited drawing itself
    ''' is not modified by this button.
    ''' </summary>
    Private Sub cmdSetAsDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAsDefault.Click
        Dim oTempGraph As IOTGraph
        Dim sStack As String = String.Empty

        Try
            If CheckInput() = False Then
                Exit Sub
            End If

            Select Case moGraph.Type
                ' Trendline subtypes share CDrawTrendline, so the type is set to make its
                ' serialized settings carry the subtype; the Text and reward-risk classes are
                ' created without setting a type.
                Case enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeLine
                    oTempGraph = New CDrawTrendline()
                    oTempGraph.SetProperties(enuGraphProp.enuGraphType, moGraph.Type)
                Case enuGraphType.enuGraphTypeText
                    oTempGraph = New CDrawAlert()
                Case enuGraphType.enuGraphTypeFibonacciRetracement, enuGraphType.enuGraphTypeEights
                    oTempGraph = New CDrawEights()
                    oTempGraph.SetProperties(enuGraphProp.enuGraphType, moGraph.Type)
                Case enuGraphType.enuGraphTypeRewardRisk
                    oTempGraph = New CDrawRewardRisk()
                ' Any other type stores nothing.
                Case Else
                    ' Generic Graph setting
                    Exit Sub
            End Select
            ' The values come from the controls, so the default reflects what is on screen even if
            ' it was never applied to moGraph.
            SetGraphSettings(oTempGraph)

            ' The defaults are stored under the temporary object's Type, so they are keyed by the
            ' subtype set above.
            moPicture.SetDefaultSettings(oTempGraph.Type, oTempGraph.GetSettings())

            oTempGraph = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub

    Private Sub cmdChangeColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeColor.Click

        Dim sStack As String = String.Empty

        Try
            ' The dialog opens on the current swatch, and Cancel leaves the swatch unchanged; the
            ' graph itself changes only through OK, Apply or Set As Default.
            dlgColor.Color = txtColor.BackColor

            If dlgColor.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtColor.BackColor = dlgColor.Color
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of ReadSettings, applied to whichever graph is passed; the CShort and CSng
    ''' conversions of text throw on invalid text, so callers run CheckInput first.
    ''' </summary>
    Private Sub SetGraphSettings(ByVal oGraph As IOTGraph)
        If oGraph.Type = enuGraphType.enuGraphTypeOther Or oGraph.Type = enuGraphType.enuGraphTypeOther Then
            oGraph.SetProperties(TrendVectorProperty.Style, cboStyle.SelectedIndex)
            oGraph.SetProperties(TrendVectorProperty.LineWidth, CShort(UdLineWidth.Value))
            ' ToOle gives 0x00BBGGRR, and the Or sets the top byte that ReadSettings masks off
            ' again; blue becomes &HFF0000 and then &HFFFF0000.
            oGraph.SetProperties(TrendVectorProperty.LineColor, System.Drawing.ColorTranslator.ToOle(txtColor.BackColor) Or &HFF000000)
        ElseIf oGraph.Type = enuGraphType.enuGraphTypeCycleLines Then
            oGraph.SetProperties(TrendVectorProperty.Style, cboStyle.SelectedIndex)
            oGraph.SetProperties(TrendVectorProperty.LineWidth, CShort(UdLineWidth.Value))
            oGraph.SetProperties(TrendVectorProperty.LineColor, System.Drawing.ColorTranslator.ToOle(txtColor.BackColor) Or &HFF000000)
        Else
            oGraph.SetProperties(TrendVectorProperty.Style, cboStyle.SelectedIndex)
            oGraph.SetProperties(TrendVectorProperty.LineWidth, CShort(UdLineWidth.Value))
            oGraph.SetProperties(TrendVectorProperty.LineColor, System.Drawing.ColorTranslator.ToOle(txtColor.BackColor) Or &HFF000000)
        End If

        Select Case oGraph.Type
            Case enuGraphType.enuGraphTypeEights, enuGraphType.enuGraphTypeRewardRisk, enuGraphType.enuGraphTypeFibonacciRetracement
                If oGraph.Type = enuGraphType.enuGraphTypeEights Then
                    ' The divide-by text has already been checked by CheckInput to be an integer
                    ' from 1 to 16.
                    oGraph.SetProperties(CDrawEights.enuEightsProp.enuEightsPropDivideBy, CShort(txtDivideBy.Text))
                    oGraph.SetProperties(TrendVectorProperty.Alerts, (CInt(chkAlert.CheckState) <> 0))
                ElseIf oGraph.Type = enuGraphType.enuGraphTypeRewardRisk Then
                    oGraph.SetProperties(CDrawRewardRisk.enuRewardRiskProp.enuRewardRiskPropRatio, CSng(txtDivideBy.Text))
                End If
                ' Only the chosen scale is written, with the key and the value both set to that
                ' enum member; with neither option checked, nothing is written.
                If optAbsValues.Checked Then
                    oGraph.SetProperties(CDrawEights.enuScaleType.enuScaleTypeAbsValue, CDrawEights.enuScaleType.enuScaleTypeAbsValue)
                ElseIf optPercentage.Checked Then
                    oGraph.SetProperties(CDrawEights.enuScaleType.enuScaleTypePercentage, CDrawEights.enuScaleType.enuScaleTypePercentage)
                End If

                oGraph.SetProperties(CDrawEights.enuEightsProp.enuEightsPropExtendLines, optExtendLinesToLastBar.Checked)
                oGraph.SetProperties(CDrawEights.enuEightsProp.enuEightsPropPriceLabels, (CInt(chkPriceLabels.CheckState) <> 0))
                ' The extend-bars text has already been checked by CheckInput to lie between 1 and
                ' 32000.
                oGraph.SetProperties(CDrawEights.enuEightsProp.enuEightsPropWidth, CShort(txtNumExtendBars.Text))

            Case enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeLine
                oGraph.SetProperties(TrendVectorProperty.Alerts, (CInt(chkAlert.CheckState) <> 0))

            Case enuGraphType.enuGraphTypeSegment
                'Not a lot to do here.....

            Case enuGraphType.enuGraphTypeParallelLines
                'Not a lot to do here.....

        End Select
        ' Written for every graph type, including types with no Case above.
        oGraph.SetProperties(enuGraphProp.enuGraphPropShowAcrossAllTimeframes, (CInt(chkShowAccrossTimeframes.CheckState) <> 0))
    End Sub

    ''' <summary>
    ''' Only Eights, Fibonacci retracement and reward-risk have fields to check; every other type
    ''' returns True. The first failing field shows its message and ends the check.
    ''' </summary>
    Private Function CheckInput() As Boolean
        CheckInput = False

        If moGraph.Type = enuGraphType.enuGraphTypeEights Or moGraph.Type = enuGraphType.enuGraphTypeFibonacciRetracement Or moGraph.Type = enuGraphType.enuGraphTypeRewardRisk Then
            If CheckInteger(CType(txtNumExtendBars, Control), CShort(1), CShort(32000)) = False Then
                Exit Function
            End If

            If moGraph.Type = enuGraphType.enuGraphTypeEights Then
                If CheckInteger(CType(txtDivideBy, Control), CShort(1), CShort(16)) = False Then
                    Exit Function
                End If
            End If
        End If

        CheckInput = True
    End Function

    ''' <summary>
    ''' On Error GoTo L0 turns any conversion failure into False, for example for "abc" or for
    ''' "40000", which is beyond Short. CShort rounds fractions, so "12.6" passes and counts as 13.
    ''' </summary>
    Private Function IsInteger(ByVal sNumber As String) As Boolean
        Dim iNumber As Short

        On Error GoTo L0
        iNumber = CShort(sNumber)

        IsInteger = True
        Exit Function

L0:
        IsInteger = False

    End Function

    ''' <summary>
    ''' The same pattern for Single: text that is not numeric, or that lies outside the range of
    ''' Single, returns False.
    ''' </summary>
    Private Function IsSingle(ByVal sNumber As String) As Boolean
        Dim fNumber As Single

        On Error GoTo L0
        fNumber = CSng(sNumber)

        IsSingle = True
        Exit Function

L0:
        IsSingle = False

    End Function

    ''' <summary>
    ''' The bounds are inclusive: with 1 to 16, "16" passes while "0" and "17" fail. A failure shows
    ''' a message naming the bounds and moves focus to the box so the user can correct it.
    ''' </summary>
    Public Function CheckInteger(ByRef txtEdit As Control, ByVal nMin As Short, ByVal nMax As Short) As Boolean

        If IsInteger(txtEdit.Text.ToString) = False Then
            CheckInteger = False
        Else
            CheckInteger = (CShort(txtEdit.Text) >= nMin And CShort(txtEdit.Text) <= nMax)
        End If

        If CheckInteger = False Then
            MsgBox("Please enter a valid number between " & CStr(nMin) & " and " & CStr(nMax) & ".", MsgBoxStyle.Exclamation)
            txtEdit.Focus()
        End If

    End Function

    ''' <summary>
    ''' The Single counterpart of CheckInteger, also with inclusive bounds, the same message and the
    ''' same focus move.
    ''' </summary>
    Public Function CheckSingle(ByRef txtEdit As Control, ByVal fMin As Single, ByVal fMax As Single) As Boolean

        If IsSingle(txtEdit.Text.ToString) = False Then
            CheckSingle = False
        Else
            CheckSingle = (CSng(txtEdit.Text) >= fMin And CSng(txtEdit.Text) <= fMax)
        End If

        If CheckSingle = False Then
            MsgBox("Please enter a valid number between " & CStr(fMin) & " and " & CStr(fMax) & ".", MsgBoxStyle.Exclamation)
            txtEdit.Focus()
        End If

    End Function

    Private Sub chkPriceLabels_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPriceLabels.CheckStateChanged
        Dim sStack As String = String.Empty

        Try
            ' CheckState 1 is Checked, so Unchecked and Indeterminate both disable the scale
            ' options, matching the rule ReadSettings applies on load.
            optAbsValues.Enabled = chkPriceLabels.CheckState = 1
            optPercentage.Enabled = chkPriceLabels.CheckState = 1

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, True)
        End Try
    End Sub
End Class
