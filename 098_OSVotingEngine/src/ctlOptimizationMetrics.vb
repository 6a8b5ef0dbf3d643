' Provides a user control for choosing how strategy performance is measured and optimized: an
' N-bars or next-pivot-point stop, the bar count or pivot term, reversing signals and the
' optimize-by calculation type. Shared LoadSettings and SaveSettings move these values between an
' INI object and stop objects. Initialize copies the stops into the controls, and ValidateInput
' followed by GetValues writes the edited controls back. When Initialize stores an add-parameter
' delegate, the control switches to a picking mode. In that mode clicks on its controls report a
' named field to the delegate instead of editing values, and typing into the check box and
' bar-count box is suppressed.
Imports EldeLin.modOTError

Friend Class ctlOptimizationMetrics
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Pairs a calculation type with its translated caption, so the optimize-by combo box can hold
    ''' the enum value while showing the caption.
    ''' </summary>
    Private Structure TypeOptimizeBy
        Public msCaption As String
        Public mnOptimizeBy As EldeLin.enuCalculationType

        Public Sub New(ByVal nOptimizeBy As EldeLin.enuCalculationType, ByVal sCaption As String)
            msCaption = sCaption
            mnOptimizeBy = nOptimizeBy
        End Sub

        ''' <summary>
        ''' The combo box displays items through ToString, so this caption is what the user sees,
        ''' while GetOptimizeByComboBoxValue reads mnOptimizeBy back from the selected item.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return msCaption
        End Function
    End Structure

    ''' <summary>
    ''' Set only by Initialize, and only when the security check passes. When it holds a delegate,
    ''' the event handlers below report the clicked field instead of editing, so Nothing means
    ''' normal editing.
    ''' </summary>
    Friend mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Routes every visible caption and tooltip through EldeLin.TL so the control shows translated
    ''' text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraOptimization.Text = EldeLin.TL("Performance")
        lblPerformance.Text = EldeLin.TL("Performance Metric:")
        lblNumbars.Text = EldeLin.TL("Number of Bars:")
        optTermLong.Text = EldeLin.TL("&Long")
        optTermMedium.Text = EldeLin.TL("&Medium")
        optTermShort.Text = EldeLin.TL("&Short")
        lblOptimizeBy.Text = EldeLin.TL("Optimize Using:")

        ToolTip1.SetToolTip(chkReversingSignals, EldeLin.TL("Enable the reversing signals."))
        ToolTip1.SetToolTip(cmbOptimizeBy, EldeLin.TL("Select the optimization method."))
        ToolTip1.SetToolTip(cmbPerformance, EldeLin.TL("Select the performance metric to use for optimizations."))
        ToolTip1.SetToolTip(txtNumBars, EldeLin.TL("Enter the number of bars to calculate performance over."))
        ToolTip1.SetToolTip(optTermShort, EldeLin.TL("Use short term next pivot points for performance calculations."))
        ToolTip1.SetToolTip(optTermMedium, EldeLin.TL("Use medium term next pivot points for performance calculations."))
        ToolTip1.SetToolTip(optTermLong, EldeLin.TL("Use long term next pivot points for performance calculations."))

    End Sub

    ''' <summary>
    ''' Shows the bar-count panel for index 0 (N-bars) and the term panel for index 1 (Next Pivot
    ''' Point). Initialize gives both panels the same vertical position, so only one of them shows.
    ''' In picking mode the panels are left as they are.
    ''' </summary>
    Private Sub cmbPerformance_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPerformance.SelectedValueChanged

        Dim strError As String = String.Empty
        Try

            If mdelAddParam IsNot Nothing Then Exit Sub

            panNumberBars.Visible = Me.cmbPerformance.SelectedIndex = 0
            panTerm.Visible = Me.cmbPerformance.SelectedIndex = 1

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            ' Reached only for exceptions the When filter accepts; any it rejects keep propagating
            ' out of the handler. Every handler in this class uses the same pattern.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' In picking mode a mouse-up on the performance combo reports the "Performance" field to the
    ''' delegate as a Long. Outside picking mode it does nothing, and normal selection goes through
    ''' SelectedValueChanged.
    ''' </summary>
    Private Sub cmbPerformance_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbPerformance.MouseUp

        Dim strError As String = String.Empty
        Try

            If mdelAddParam Is Nothing Then Exit Sub
            ' The identifier is a three-element string array with the field name last. Every
            ' handler below uses the same shape; only the name, field type and the Boolean and
            ' numeric arguments vary.
            mdelAddParam(New String() {Nothing, Nothing, "Performance"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 1, 1)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same reporting as the performance combo, here for the "OptimizeBy" field.
    ''' </summary>
    Private Sub cmbOptimizeBy_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbOptimizeBy.MouseUp

        Dim strError As String = String.Empty
        Try

            If Me.mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "OptimizeBy"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 4, 1)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three term options. In normal mode it checks only the clicked option
    ''' and clears the other two, so clicking optTermShort leaves Long and Medium unchecked. In
    ''' picking mode the checked state is not touched and the "Term" field is reported instead.
    ''' </summary>
    Private Sub optConflict_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTermLong.Click, optTermMedium.Click, optTermShort.Click

        Dim strError As String = String.Empty
        Try

            If mdelAddParam Is Nothing Then
                optTermLong.Checked = (sender Is optTermLong)
                optTermMedium.Checked = (sender Is optTermMedium)
                optTermShort.Checked = (sender Is optTermShort)
            Else
                mdelAddParam(New String() {Nothing, Nothing, "Term"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 2, 1)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' In normal mode the click flips the box's Checked state in code. In picking mode the state is
    ''' left unchanged and "ReversingSignal" is reported as a Boolean field.
    ''' </summary>
    Private Sub chkReversingSignals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReversingSignals.Click

        Dim strError As String = String.Empty
        Try

            If Me.mdelAddParam Is Nothing Then
                chkReversingSignals.Checked = Not (chkReversingSignals.Checked)
            Else
                mdelAddParam(New String() {Nothing, Nothing, "ReversingSignal"}, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the bar-count box only matters in picking mode, where it reports "NumBars"; in
    ''' normal mode the box handles typing itself.
    ''' </summary>
    Private Sub txtNumBars_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumBars.Click

        Dim strError As String = String.Empty
        Try

            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "NumBars"}, EldeLin.enuFieldType.enuFieldTypeLong, False, -1, 5, 1)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both the check box and the bar-count box. In picking mode SuppressKeyPress drops
    ''' every key, so neither value can change from the keyboard while fields are being picked; in
    ''' normal mode keys pass through.
    ''' </summary>
    Private Sub chkReversingSignals_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chkReversingSignals.KeyDown, txtNumBars.KeyDown

        Dim strError As String = String.Empty
        Try

            If mdelAddParam IsNot Nothing Then e.SuppressKeyPress = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The delegate is stored before SelectedIndex is set. In picking mode the SelectedValueChanged
    ''' handler therefore exits early and panel visibility is not updated.
    ''' </summary>
    Friend Sub Initialize(ByVal oStopNBar As EldeLin.CStopBase, _
                          ByVal oStopNPP As EldeLin.CStopBase, _
                          ByVal bReversingSignals As Boolean, _
                          ByVal nOptimizeBy As EldeLin.enuCalculationType, _
                          ByVal delAddparam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' Without the authorization the delegate is dropped, and the control stays in normal
        ' editing mode whatever the caller passed.
        If goSecurity.AuthorizedStrategyWizard3 = True Then mdelAddParam = delAddparam

        ' Both panels move to the check box's row, so they overlap and the visibility switch in
        ' SelectedValueChanged decides which one shows.
        panTerm.Location = New Point(panTerm.Location.X, chkReversingSignals.Top)
        panNumberBars.Location = New Point(panNumberBars.Location.X, chkReversingSignals.Top)

        ' Item order matters: index 0 must be N-bars and index 1 Next Pivot Point, because the
        ' visibility handler and GetStopsInformation map those indexes to the two stops.
        cmbPerformance.Items.Clear()
        cmbPerformance.Items.Add(EldeLin.TL("N-bars"))
        cmbPerformance.Items.Add(EldeLin.TL("Next Pivot Point"))

        ' An enabled N-bar stop selects index 0, otherwise index 1. Setting SelectedIndex raises
        ' SelectedValueChanged, which updates the panels in normal mode.
        cmbPerformance.SelectedIndex = IIf(oStopNBar.Enabled, 0, 1)

        ' Only the first stop parameter is shown; a stop with no parameters leaves the text box as
        ' it was.
        If oStopNBar.NumParameters >= 1 Then
            Me.txtNumBars.Text = oStopNBar.ParameterValue(0).ToString
        End If

        ' A term outside these three cases leaves the options as they were.
        Select Case oStopNPP.Term
            Case EldeLin.enuTerm.enuTermShort : optTermShort.Checked = True
            Case EldeLin.enuTerm.enuTermMedium : optTermMedium.Checked = True
            Case EldeLin.enuTerm.enuTermLong : optTermLong.Checked = True
        End Select

        chkReversingSignals.Checked = bReversingSignals
        SetOptimizeByComboBox(cmbOptimizeBy, nOptimizeBy)

        ' The hand cursor marks the controls that report a field when clicked in picking mode.
        If Me.mdelAddParam IsNot Nothing Then

            cmbPerformance.Cursor = Cursors.Hand
            chkReversingSignals.Cursor = Cursors.Hand
            optTermShort.Cursor = Cursors.Hand
            optTermMedium.Cursor = Cursors.Hand
            optTermLong.Cursor = Cursors.Hand
            cmbOptimizeBy.Cursor = Cursors.Hand

        End If

    End Sub

    ''' <summary>
    ''' The check box and combo go to the ByRef arguments, and the stop settings go into the two
    ''' stop objects. Call ValidateInput first, since GetStopsInformation converts the bar-count
    ''' text with CSng, which throws on non-numeric text.
    ''' </summary>
    Public Sub GetValues(ByVal oStopNBar As EldeLin.CStopBase, _
                         ByVal oStopNPP As EldeLin.CStopBase, _
                         ByRef bReversingSignals As Boolean, _
                         ByRef nOptimizeBy As EldeLin.enuCalculationType)

        bReversingSignals = Me.chkReversingSignals.Checked
        nOptimizeBy = GetOptimizeByComboBoxValue(cmbOptimizeBy)
        GetStopsInformation(oStopNBar, oStopNPP)
    End Sub

    ''' <summary>
    ''' Checks only the bar-count text, which GetStopsInformation later converts. Fractional values
    ''' of one or more pass, so "2.5" is accepted and CSng stores 2.5 in the N-bar stop's first
    ''' parameter.
    ''' </summary>
    Friend Function ValidateInput() As Boolean

        ' Exit Function returns False. A value such as "0.4" is numeric, but it is below one, so it
        ' is rejected as not positive.
        If Not IsNumeric(txtNumBars.Text) Then
            MsgBox(EldeLin.TL("The 'Number of Bars' value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        ElseIf CDbl(txtNumBars.Text) < 1 Then
            MsgBox(EldeLin.TL("The 'Number of Bars' value needs to be positive!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a fresh CBlockStops and both stop objects from the INI data, replacing whatever the
    ''' ByRef arguments held. bDefNBar is passed as the LoadData default for the N-bar stop's
    ''' Enabled key, and its inverse for the next-pivot-point stop.
    ''' </summary>
    Friend Shared Sub LoadSettings(ByVal oIni As OSUtility.CIni, _
                        ByRef oStops As OSVotingEngine.CBlockStops, _
                        ByRef oStopNBar As EldeLin.CStopBase, _
                        ByRef oStopNPP As EldeLin.CStopBase, _
                        ByVal bDefNBar As Boolean, _
                        ByRef bReversingSignals As Boolean, _
                        ByVal bDefaultReversing As Boolean, _
                        ByRef nOptimizeBy As EldeLin.enuCalculationType, _
                        ByVal nDefaultOptimizeBy As EldeLin.enuCalculationType)

        oStops = New OSVotingEngine.CBlockStops
        oStopNBar = New OSStops.CStops_NBar
        LoadStop(oIni, oStopNBar, bDefNBar)
        oStopNPP = New OSStops.CStops_NextPivotPoint
        LoadStop(oIni, oStopNPP, Not bDefNBar)

        ' If the INI leaves both stops disabled, the default is forced so one is enabled; for
        ' example, bDefNBar True enables N-bar and disables next pivot point. If both are enabled
        ' in the INI, both stay enabled.
        If oStopNBar.Enabled = False And oStopNPP.Enabled = False Then
            oStopNBar.Enabled = bDefNBar
            oStopNPP.Enabled = Not bDefNBar
        End If

        ' Only enabled stops join the block: next pivot point first, then N-bar.
        If oStopNPP.Enabled Then oStops.AddStop(oStopNPP)
        If oStopNBar.Enabled Then oStops.AddStop(oStopNBar)

        bReversingSignals = oIni.LoadData("General", "ReversingSignals", bDefaultReversing)
        oStops.ReversingSignals = bReversingSignals

        ' The enum is read as an Integer and converted back. SetOptimizeByComboBox later selects
        ' APR for any value it does not list.
        nOptimizeBy = oIni.LoadData("General", "OptimizeBy", CInt(nDefaultOptimizeBy))

    End Sub

    ''' <summary>
    ''' Writes the same General keys and per-stop keys that LoadSettings reads, so the two must
    ''' change together.
    ''' </summary>
    Public Shared Sub SaveSettings(ByVal oIni As OSUtility.CIni, _
                              ByVal oStopNBar As EldeLin.CStopBase, _
                              ByVal oStopNPP As EldeLin.CStopBase, _
                              ByVal bReversingSignals As Boolean, _
                              ByVal nOptimizeBy As EldeLin.enuCalculationType)

        oIni.SaveData("General", "OptimizeBy", CInt(nOptimizeBy))
        oIni.SaveData("General", "ReversingSignals", bReversingSignals)
        SaveStop(oIni, oStopNBar)
        SaveStop(oIni, oStopNPP)
    End Sub

    ''' <summary>
    ''' Refills the box with four entries in a fixed order and selects the one matching nSelect. Any
    ''' other value selects index 1, which is APR.
    ''' </summary>
    Public Shared Sub SetOptimizeByComboBox(ByVal cmbBox As ComboBox, ByVal nSelect As EldeLin.enuCalculationType)

        cmbBox.Items.Clear()
        cmbBox.Items.Insert(0, New TypeOptimizeBy(EldeLin.enuCalculationType.enuCalculationTypeHitRate, EldeLin.TL("Hit Rate")))
        cmbBox.Items.Insert(1, New TypeOptimizeBy(EldeLin.enuCalculationType.enuCalculationTypeAPR, EldeLin.TL("APR")))
        cmbBox.Items.Insert(2, New TypeOptimizeBy(EldeLin.enuCalculationType.enuCalculationTypeNetProfit, EldeLin.TL("Net Profit")))
        cmbBox.Items.Insert(3, New TypeOptimizeBy(EldeLin.enuCalculationType.enuCalculationTypeAvgPerTrade, EldeLin.TL("Profit per Trade")))

        Select Case nSelect
            Case EldeLin.enuCalculationType.enuCalculationTypeHitRate : cmbBox.SelectedIndex = 0
            Case EldeLin.enuCalculationType.enuCalculationTypeAPR : cmbBox.SelectedIndex = 1
            Case EldeLin.enuCalculationType.enuCalculationTypeNetProfit : cmbBox.SelectedIndex = 2
            Case EldeLin.enuCalculationType.enuCalculationTypeAvgPerTrade : cmbBox.SelectedIndex = 3
            Case Else : cmbBox.SelectedIndex = 1
        End Select

    End Sub
    ''' <summary>
    ''' The box must have been filled by SetOptimizeByComboBox, because DirectCast throws
    ''' InvalidCastException for any other item type.
    ''' </summary>
    Public Shared Function GetOptimizeByComboBoxValue(ByVal cmbBox As ComboBox) As EldeLin.enuCalculationType
        Return DirectCast(cmbBox.SelectedItem, TypeOptimizeBy).mnOptimizeBy

    End Function

    ''' <summary>
    ''' Reads one stop from the INI section named after the stop. The stop's current UseClosePrice
    ''' and Unit, and each parameter's fixed value, are the LoadData defaults. Parameters are keyed
    ''' Param_0, Param_1 and so on, up to NumParameters minus one.
    ''' </summary>
    Private Shared Sub LoadStop(ByVal oIni As OSUtility.CIni, _
                          ByVal oStop As EldeLin.CStopBase, _
                          ByVal bDefEnabled As Boolean)

        oStop.Enabled = oIni.LoadData(oStop.Name, "Enabled", bDefEnabled)
        oStop.UseClosePrice = oIni.LoadData(oStop.Name, "UseClosePrice", oStop.UseClosePrice)
        oStop.Unit = oIni.LoadData(oStop.Name, "Unit", CType(oStop.Unit, Integer))
        Dim nIndex As Integer
        For nIndex = 0 To oStop.NumParameters - 1
            oStop.ParameterValue(nIndex) = oIni.LoadData(oStop.Name, "Param_" & nIndex, oStop.ParameterFixedValue(nIndex))
        Next
        ' Term is read only for stops that use it, with Medium as the default.
        If oStop.TermUsed Then oStop.Term = oIni.LoadData(oStop.Name, "Term", CInt(EldeLin.enuTerm.enuTermMedium))

    End Sub

    ''' <summary>
    ''' Writes the same section and keys that LoadStop reads, including Term only when the stop uses
    ''' it.
    ''' </summary>
    Private Shared Sub SaveStop(ByVal oIni As OSUtility.CIni, ByVal oStop As EldeLin.CStopBase)

        oIni.SaveData(oStop.Name, "Enabled", oStop.Enabled)
        oIni.SaveData(oStop.Name, "UseClosePrice", oStop.UseClosePrice)
        oIni.SaveData(oStop.Name, "Unit", CType(oStop.Unit, Integer))
        Dim nIndex As Integer
        For nIndex = 0 To oStop.NumParameters - 1
            oIni.SaveData(oStop.Name, "Param_" & nIndex, oStop.ParameterValue(nIndex))
        Next
        If oStop.TermUsed Then oIni.SaveData(oStop.Name, "Term", CInt(oStop.Term))

    End Sub

    ''' <summary>
    ''' Enables exactly one stop according to the performance combo index. It also copies the bar
    ''' count into the N-bar stop's first parameter and sets the pivot term.
    ''' </summary>
    Private Sub GetStopsInformation(ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase)

        oStopNBar.Enabled = (cmbPerformance.SelectedIndex = 0)
        If oStopNBar.NumParameters >= 1 Then oStopNBar.ParameterValue(0) = CSng(Me.txtNumBars.Text)

        oStopNPP.Enabled = (cmbPerformance.SelectedIndex = 1)
        ' Select Case True takes the first checked option; if none is checked, the stop's Term
        ' keeps its earlier value.
        Select Case True
            Case optTermShort.Checked : oStopNPP.Term = EldeLin.enuTerm.enuTermShort
            Case optTermMedium.Checked : oStopNPP.Term = EldeLin.enuTerm.enuTermMedium
            Case optTermLong.Checked : oStopNPP.Term = EldeLin.enuTerm.enuTermLong
        End Select

    End Sub

End Class
