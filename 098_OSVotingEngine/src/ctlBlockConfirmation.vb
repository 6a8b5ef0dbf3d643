' A user control that edits a voting block's confirmation settings: how many bars before and after
' a signal count toward confirmation, and whether any, all or a percentage of signals must fire.
' The delegate passed to Initialize chooses one of two modes. With no delegate the fields are
' edited normally. With a delegate, a click on a field or option sends that field's parameter name
' to the delegate, and typing is blocked. Initialize loads the controls, ValidateInput checks
' their text, and GetValues reads them back, so GetValues should run only after ValidateInput has
' returned True.
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports System.ComponentModel

Friend Class ctlBlockConfirmation
	Inherits ctlBase
	
	''' <summary>
	''' Set only by Initialize. Nothing means normal editing; any other value turns on finder mode,
	''' which every click and key handler below checks.
	''' </summary>
	Public mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    
    ''' <summary>
    ''' Called last in Initialize, after the values and cursors are set, to fill every caption and
    ''' tooltip through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraTolerance.Text = TL("Confirmation Tolerance")
        fraConfirmation.Text = TL("Minimum number of Signals")
        lblVotingToleranceBefore.Text = TL("Before signal:")
        lblVotingToleranceAfter.Text = TL("After signal:")
        lblBarsBefore.Text = TL("bars")
        lblBarsAfter.Text = TL("bars")
        lblPercent.Text = TL("%")
        optAny.Text = TL("An&y")
        optAll.Text = TL("&All")
        optPercent.Text = TL("At &Least")
        ToolTip1.SetToolTip(optAny, TL("A single signal is enough to confirm."))
        ToolTip1.SetToolTip(optAll, TL("All need to fire to confirm."))
        ToolTip1.SetToolTip(optPercent, TL("The specified percentage of signals is required to confirm."))
        ToolTip1.SetToolTip(txtToleranceBefore, TL("Enter the number of bars prior to the signal, in which period signals are considered for confirmation."))
        ToolTip1.SetToolTip(txtToleranceAfter, TL("Enter the number of bars after the signal, in which period signals are considered for confirmation."))
        ToolTip1.SetToolTip(txtConfirmPct, TL("Enter the percentage of signals required to confirm."))
    End Sub
    
    ''' <summary>
    ''' Shared by all three options, so it runs when one is checked and when another is unchecked.
    ''' The percentage box is usable only while At Least is selected. VB runs the When filter before
    ''' unwinding: an exception reaches LogError only if FilterNativeException returns True, and any
    ''' other exception goes on to the caller.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAny.CheckedChanged, optAll.CheckedChanged, optPercent.CheckedChanged
        Dim sNativeStack As String = String.Empty
        
        Try
            txtConfirmPct.Enabled = optPercent.Checked
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
	End Sub
	
	''' <summary>
	''' One handler for the three options, with its behaviour split by mode.
	''' </summary>
	Private Sub optAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAll.Click, optAny.Click, optPercent.Click
        Dim sNativeStack As String = String.Empty
        
        Try
            If mdelAddParam Is Nothing Then
                ' Set from the sender alone: Mono toggles a button with AutoCheck off before its
                ' Click, so its Checked state says nothing here.
                optAll.Checked = sender Is optAll
                optAny.Checked = sender Is optAny
                optPercent.Checked = sender Is optPercent
            Else
                ' In finder mode the option states are left unchanged; the ConfirmMethod name is
                ' passed as a Long field with the other arguments fixed as shown.
                mdelAddParam(New String() {Nothing, Nothing, "ConfirmMethod"}, enuFieldType.enuFieldTypeLong, True, Nothing, 2, 1)
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
	End Sub
	
	''' <summary>
	''' Does nothing in normal mode. In finder mode the click sends ToleranceBefore as a Long field.
	''' </summary>
	Private Sub txtToleranceBefore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtToleranceBefore.Click
        Dim sNativeStack As String = String.Empty
        
        Try
            If (mdelAddParam Is Nothing) = False Then
                mdelAddParam(New String() {Nothing, Nothing, "ToleranceBefore"}, enuFieldType.enuFieldTypeLong, False, Nothing, Nothing, Nothing)
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
	End Sub
	
	''' <summary>
	''' Same as the Before box, but sends ToleranceAfter.
	''' </summary>
	Private Sub txtToleranceAfter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtToleranceAfter.Click
        Dim sNativeStack As String = String.Empty
        
        Try
            If (mdelAddParam Is Nothing) = False Then
                mdelAddParam(New String() {Nothing, Nothing, "ToleranceAfter"}, enuFieldType.enuFieldTypeLong, False, Nothing, Nothing, Nothing)
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
	End Sub
	
	''' <summary>
	''' Unlike the tolerances, the percentage is sent as a Single field, because it can hold
	''' fractions.
	''' </summary>
	Private Sub txtConfirmPct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfirmPct.Click
        Dim sNativeStack As String = String.Empty
        
        Try
            If (mdelAddParam Is Nothing) = False Then
                mdelAddParam(New String() {Nothing, Nothing, "ConfirmPct"}, enuFieldType.enuFieldTypeSingle, False, Nothing, Nothing, Nothing)
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only the After box has this handler. SuppressKeyPress also stops the KeyPress event, so in
    ''' finder mode the digit filter below never sees these keys.
    ''' </summary>
    Private Sub txtToleranceAfter_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtToleranceAfter.KeyDown
        Dim sNativeStack As String = String.Empty

        Try
            ' Marks every key as handled in finder mode and suppresses the typed character.
            If Not mdelAddParam Is Nothing Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
	End Sub
	
    ''' <summary>
    ''' Both tolerance boxes accept only the digits 0 to 9 and Backspace (code 8). For example, '7'
    ''' is kept, while '-' and '.' are dropped, so a typed tolerance can't be negative or
    ''' fractional. Pasted text is not a key press, which is why ValidateInput still checks the
    ''' value.
    ''' </summary>
    Private Sub txtTolerance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtToleranceBefore.KeyPress, txtToleranceAfter.KeyPress
        If ((e.KeyChar < Chr(Asc("0"))) Or (e.KeyChar > Chr(Asc("9")))) And Not (e.KeyChar = ChrW(8)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' In finder mode every character is rejected. In normal mode any character is accepted,
    ''' including a decimal point, and ValidateInput judges the result.
    ''' </summary>
    Private Sub txtConfirmPct_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtConfirmPct.KeyPress
        Dim sNativeStack As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                e.Handled = True
            End If
            Exit Sub
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' A negative timeframe disables the After box and its label and forces the value to "0". A
    ''' timeframe of 0 or more re-enables them and keeps whatever text is already there.
    ''' </summary>
    Friend Sub UpdateToleranceUI(ByVal nTimeframe As Integer)
        txtToleranceAfter.Enabled = (nTimeframe >= 0)
        lblVotingToleranceAfter.Enabled = (nTimeframe >= 0)
        If nTimeframe < 0 Then
            txtToleranceAfter.Text = "0"
        End If
    End Sub
	
	''' <summary>
	''' The delegate is stored first, so the mode is known before any control is changed. Setting
	''' Checked here fires CheckedChanged, which enables or disables the percentage box, but does
	''' not raise Click, so the delegate is not called while the form loads.
	''' </summary>
	Friend Sub Initialize(ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer, ByVal nTimeframe As Integer, ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByVal fConfirmPct As Single, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        txtToleranceBefore.Text = nToleranceBefore.ToString
		txtToleranceAfter.Text = nToleranceAfter.ToString
		' Runs after the After text is loaded, so a negative timeframe replaces the stored value
		' with "0".
		UpdateToleranceUI(nTimeframe)
		' The percentage is stored as a fraction and shown as a percent: 0.25 becomes "25".
		txtConfirmPct.Text = CStr(100 * fConfirmPct)
		' If the value matches none of the three cases, the options keep their current state.
		Select Case nConfirmMethod
			Case CBlockConfirmation.enuConfirmationMethod.enuAny
				optAny.Checked = True
			Case CBlockConfirmation.enuConfirmationMethod.enuAll
				optAll.Checked = True
			Case CBlockConfirmation.enuConfirmationMethod.enuPercentage
				optPercent.Checked = True
		End Select
        ' The hand cursor marks the fields and options that respond to clicks in finder mode.
        If Not mdelAddParam Is Nothing Then
            txtToleranceBefore.Cursor = Cursors.Hand
            txtToleranceAfter.Cursor = Cursors.Hand
            txtConfirmPct.Cursor = Cursors.Hand
            optAny.Cursor = Cursors.Hand
            optAll.Cursor = Cursors.Hand
            optPercent.Cursor = Cursors.Hand
        End If

        TranslateForm()
	End Sub
	
	''' <summary>
	''' CInt and CSng throw on text that is not numeric, so ValidateInput must pass first. CInt
	''' rounds to the nearest even integer, so "2.5" gives 2 and "3.5" gives 4. A percentage of "40"
	''' is returned as 0.4.
	''' </summary>
	Friend Sub GetValues(ByRef nToleranceBefore As Integer, ByRef nToleranceAfter As Integer, ByRef nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByRef fConfirmPct As Single)
		nToleranceBefore = CInt(txtToleranceBefore.Text)
		nToleranceAfter = CInt(txtToleranceAfter.Text)
        fConfirmPct = CSng(txtConfirmPct.Text) / 100
        ' Select Case True takes the first option that is checked. If none is checked,
        ' nConfirmMethod keeps the value the caller passed in, because it is ByRef.
        Select Case True
            Case optAny.Checked = True
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAny
            Case optAll.Checked = True
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAll
            Case optPercent.Checked = True
                nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuPercentage
        End Select
	End Sub
	
	''' <summary>
	''' The checks run in order and stop at the first failure, which shows one message and returns
	''' the default False. A tolerance must be numeric, at least 0 and no larger than
	''' Integer.MaxValue. Fractions such as "2.5" pass this check.
	''' </summary>
	Friend Function ValidateInput() As Boolean
        Dim fConfirmPct As Single
        If IsNumeric(txtToleranceBefore.Text) = False Then
            MsgBox(TL("The confirmation tolerance 'Before signal' needs to be a numeric value!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf CDbl(txtToleranceBefore.Text) < 0 Then
            MsgBox(TL("The confirmation tolerance 'Before signal' cannot be negative!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf CDbl(txtToleranceBefore.Text) > Integer.MaxValue Then
            MsgBox(TL("The confirmation tolerance 'Before signal' is too large!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf IsNumeric(txtToleranceAfter.Text) = False Then
            MsgBox(TL("The confirmation tolerance 'After signal' needs to be a numeric value!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf CDbl(txtToleranceAfter.Text) < 0 Then
            MsgBox(TL("The confirmation tolerance 'After signal' cannot be negative!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf CDbl(txtToleranceAfter.Text) > Integer.MaxValue Then
            MsgBox(TL("The confirmation tolerance 'After signal' is too large!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        ElseIf IsNumeric(txtConfirmPct.Text) = False Then
            MsgBox(TL("The confirmation percentage needs to be a numeric value!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        End If
        ' The percentage is checked as a fraction: "150" becomes 1.5 and is rejected, while "0"
        ' and "100" are accepted.
        fConfirmPct = CSng(txtConfirmPct.Text) / 100
        If (fConfirmPct < 0) Or (fConfirmPct > 1) Then
            MsgBox(TL("The confirmation percentage needs to be between 0% and 100%!"), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Function
        End If
        ' Reached only when every check above has passed.
        ValidateInput = True
    End Function
End Class
