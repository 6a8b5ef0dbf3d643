' Shows a drop-down list of periods, each a periodicity and compression pair held as a CPeriod,
' and maps the chosen text back to a period. The periods live in one sorted list that is keyed and
' ordered by CPeriod itself. Items holds only their text labels, long or short depending on the
' Short flag, and hides periods not marked Analyze unless ShowAll is set. A caller runs
' ResetCollection first, then fills the store with AddALLPCs or AddPeriodicityCompression, then
' calls Init to build and select the items. Later flag changes and Add rebuild the items through
' ReloadPeriods, and the base control's click and selection events are raised again with the
' parsed pair.
Option Strict Off
Option Explicit On

Imports EldeLin.modOTError
Imports EldeLin.modLocalize

<ComClass("7B1B40F7-B2BE-4172-AA4F-91E49BAAA287", "22BF1F34-9B5C-41A0-9BC8-03F2B15B9248", "B69DECC2-BB42-456F-9052-1610E5DE57E7")> _
Partial Public Class ctlCmbPC
	Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Each Changing event passes the proposed value ByRef. A handler can set it back to the
    ''' current value to cancel the change, because each setter compares the value again after
    ''' raising the event.
    ''' </summary>
    Public Event EODChanging(ByRef bEOD As Boolean)
    Public Event EODChanged()
    Public Event ShortChanging(ByRef bShort As Boolean)
    Public Event ShortChanged()
    Public Event EditableChanging(ByRef bEditable As Boolean)
    Public Event EditableChanged()
    Public Event ShowAllChanging(ByRef bShowAll As Boolean)
    Public Event ShowAllChanged()
    ''' <summary>
    ''' These reuse the base event names but carry a ClickEventArgs with the parsed pair. They are
    ''' raised from the handlers of the base Click and SelectedIndexChanged events below.
    ''' </summary>
    Public Event Click(ByVal Sender As Object, ByVal e As ClickEventArgs)
    Public Event SelectedIndexChanged(ByVal Sender As Object, ByVal e As ClickEventArgs)
	
	''' <summary>
	''' Key and value are the same CPeriod object, and the list's comparer is the CPeriod given in
	''' ResetCollection. Lookups and duplicate checks therefore follow CPeriod's comparison, not
	''' object identity. It stays Nothing until ResetCollection runs.
	''' </summary>
	Private mcolPeriods As System.Collections.SortedList
    Private mbShort As Boolean
    Private mbShowAll As Boolean
	''' <summary>
	''' Kept in step with DropDownStyle: DropDown when True, DropDownList when False.
	''' </summary>
	Private mbEditable As Boolean
	''' <summary>
	''' Read only when Enter is pressed, to refuse intraday entries. Changing it does not alter the
	''' periods already listed.
	''' </summary>
	Private mbEOD As Boolean

    ''' <summary>
    ''' The period store is not created here, so ResetCollection must be called before any Add,
    ''' PeriodExists or Init.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
	
    <System.Runtime.InteropServices.ProgId("ClickEventArgs_NET.ClickEventArgs")> Partial Public NotInheritable Class ClickEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Public fields rather than properties hold the pair parsed from the selected label.
        ''' </summary>
        Public nPeriodicity As EldeLin.enuPeriodicity
        Public nCompression As Short

        Public Sub New(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
        End Sub
    End Class

    ''' <summary>
    ''' Keeps Editable in step when DropDownStyle is changed directly. When the Editable setter
    ''' causes this call, the flag already holds the new value, so the assignment here changes
    ''' nothing and does not loop.
    ''' </summary>
    Protected Overrides Sub OnDropDownStyleChanged(ByVal e As System.EventArgs)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            Select Case DropDownStyle
                Case Windows.Forms.ComboBoxStyle.DropDown
                    Editable = True
                Case Windows.Forms.ComboBoxStyle.DropDownList
                    Editable = False
                Case Windows.Forms.ComboBoxStyle.Simple
                    ' Simple style is not allowed. Setting DropDown re-enters this method, which
                    ' sets Editable True on that nested call, so the base handler runs once for
                    ' each style.
                    DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown
            End Select
            MyBase.OnDropDownStyleChanged(e)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Base handlers see the key first; only then is it suppressed. When the control is not
    ''' editable, every key press is marked handled, so typed text never changes the list.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            Dim oPeriod As CPeriod
            MyBase.OnKeyPress(e)
            If Not mbEditable Then
                e.Handled = True
                Exit Sub
            End If
            ' Enter (character 13) commits the typed text: it is parsed into a period, checked,
            ' stored if new, and selected.
            If e.KeyChar = Chr(13) Then
                e.Handled = True
                oPeriod = New CPeriod
                'Parse the custom-entered description...
                oPeriod.SetPCFromFuzzyDescription(Me.Text)
                ' A periodicity of -100 or a negative compression after parsing means the text was
                ' not understood, so the text is left as typed and nothing is added.
                If oPeriod.Periodicity = -100 OrElse oPeriod.Compression < 0 Then
                    Exit Sub
                End If
                ' In EOD mode an intraday period is refused with a message, and the selection
                ' falls back to the first item if there is one.
                If mbEOD AndAlso CPeriod.IsIntradayPeriodicity(oPeriod.Periodicity) Then 'EOD intraday not allowed
                    MsgBox(TL("Intraday periodicities not allowed in End-of-Day profiles."), MsgBoxStyle.Exclamation)
                    If Items.Count > 0 Then SelectedIndex = 0 'set selected index to first item in list
                    Exit Sub 'don't want to add this period!
                End If
                ' Add to list if it's not already there
                If PeriodExists(oPeriod) Then
                    ' The period is already stored, so it is only selected by its label. If it is
                    ' hidden because it is not Analyze and ShowAll is off, SetPeriod finds no
                    ' label and the selection stays as it was.
                    SetPeriod(oPeriod)
                Else
                    ' Passing True marks the new period Analyze so that ReloadPeriods shows it
                    ' even with ShowAll off. The rebuilt list places it in sorted order, and the
                    ' next line then selects it.
                    Add(oPeriod, True)
                    SetPeriod(oPeriod)
                End If
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Public Property EOD() As Boolean
		Get
            'EOD defined property
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                ' Assigning to the property name sets the getter's return value.
                EOD = mbEOD
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
		End Get
		Set(ByVal Value As Boolean)
			'EOD defined property
			If mbEOD <> Value Then
                ' Raised only for a real change, so setting the current value raises no events.
                RaiseEvent EODChanging(Value)
                If mbEOD <> Value Then
                    mbEOD = Value
                    RaiseEvent EODChanged()
                End If
            End If
        End Set
    End Property

    Public Property [Short]() As Boolean
        Get
            'Short defined property
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                [Short] = mbShort
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'Short defined property
            If mbShort <> Value Then
                Dim oOldSelected As CPeriod
                ' The handler may change Value, so the flag is compared again before anything
                ' changes.
                RaiseEvent ShortChanging(Value)
                If mbShort <> Value Then
                    ' The old selection must be read before the flag flips, because
                    ' GetSelectedPeriod matches labels in the current long or short form.
                    ' Afterwards ReloadPeriods rebuilds the items in the new form and selects the
                    ' same period again.
                    oOldSelected = GetSelectedPeriod()
                    mbShort = Value
                    ReloadPeriods(oOldSelected)
                    RaiseEvent ShortChanged()
                End If
            End If
        End Set
    End Property

    Public Property ShowAll() As Boolean
        Get
            'ShowAll defined property
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                ShowAll = mbShowAll
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'ShowAll defined property
            If mbShowAll <> Value Then
                Dim oOldSelected As CPeriod
                RaiseEvent ShowAllChanging(Value)
                If mbShowAll <> Value Then
                    ' Read before the flag changes, as for Short. When ShowAll is turned off and
                    ' the old selection is not Analyze, its label is gone after the reload and
                    ' nothing is selected.
                    oOldSelected = GetSelectedPeriod()
                    mbShowAll = Value
                    ReloadPeriods(oOldSelected)
                    RaiseEvent ShowAllChanged()
                End If
            End If
        End Set
    End Property

    Public Property Editable() As Boolean
        Get
            'Editable defined property
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                Editable = mbEditable
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'Editable defined property
            If mbEditable <> Value Then
                RaiseEvent EditableChanging(Value)
                If mbEditable <> Value Then
                    ' The flag is stored before DropDownStyle changes. The re-entrant
                    ' OnDropDownStyleChanged then finds the same value and the setter does not
                    ' recurse.
                    mbEditable = Value
                    If mbEditable Then
                        DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown
                    Else
                        DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                    End If
                    RaiseEvent EditableChanged()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets Analyze on the object passed in, before storing it. If an equal period is already
    ''' stored, the stored instance keeps its own Analyze flag, because the insert is skipped.
    ''' </summary>
    Overloads Sub Add(ByVal oPeriod As CPeriod, ByVal bAnalyze As Boolean)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            oPeriod.Analyze = bAnalyze
            Add(oPeriod)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Overloads Sub Add(ByVal oPeriod As CPeriod)
        Dim sNativeError As String : sNativeError = String.Empty
        Try
            ' Skipping duplicates by the comparer avoids the exception SortedList.Add raises for
            ' an existing key.
            If Not PeriodExists(oPeriod) Then mcolPeriods.Add(oPeriod, oPeriod)
            ' Rebuilds the items from the stored periods that Init would show and then selects the
            ' old period again if its label is still there.
            ReloadPeriods(GetSelectedPeriod())
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub
	
	Public Function PeriodExists(ByVal oPeriod As CPeriod) As Boolean
        Dim sNativeError As String : sNativeError = String.Empty
        Try
            ' ContainsKey uses the list's CPeriod comparer, so a different CPeriod instance with
            ' matching values counts as present.
            PeriodExists = mcolPeriods.ContainsKey(oPeriod)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Function

    Public Function PeriodExists(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim sNativeError As String : sNativeError = String.Empty
        Try
            ' Builds a temporary CPeriod only to use it as a lookup key.
            PeriodExists = PeriodExists(New CPeriod(nPeriodicity, nCompression))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Function

    Public ReadOnly Property Period() As CPeriod
        Get
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                ' Returns the stored instance whose label equals the selected item, or Nothing
                ' when no stored label matches.
                Period = GetSelectedPeriod()
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Periodicity() As EldeLin.enuPeriodicity
        Get
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                Dim oPeriod As CPeriod

                oPeriod = GetSelectedPeriod()
                If oPeriod Is Nothing Then
                    ' -100 signals no selection, the same value OnKeyPress treats as a failed
                    ' parse.
                    Periodicity = -100
                Else
                    Periodicity = oPeriod.Periodicity
                End If
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Dim sNativeError As String : sNativeError = String.Empty

            Try
                Dim oPeriod As CPeriod

                oPeriod = GetSelectedPeriod()
                If oPeriod Is Nothing Then
                    ' 0 signals no selection; periods from the click handlers always have a
                    ' compression above 0.
                    Compression = 0
                Else
                    Compression = oPeriod.Compression
                End If
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    Public Overloads Sub SetPeriod(ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                   ByVal nCompression As Short)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' The temporary period is matched by its label text, not by the comparer, so it needs
            ' only to produce the same description as a stored one.
            SetPeriod(New CPeriod(nPeriodicity, nCompression))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Public Overloads Sub SetPeriod(ByVal oPeriod As CPeriod)
        Dim sNativeError As String : sNativeError = String.Empty
        Try
            Dim nIndex As Integer

            ' Items holds plain strings, so a period is found by its label in the current form.
            ' For example, with Short on, only ShortDescription can match.
            If [Short] Then
                nIndex = Items.IndexOf(oPeriod.ShortDescription)
            Else
                nIndex = Items.IndexOf(oPeriod.Description)
            End If
            ' A label that is not shown leaves the current selection unchanged instead of clearing
            ' it.
            If nIndex >= 0 Then SelectedIndex = nIndex
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Private Sub ReloadPeriods(ByVal oPeriod As CPeriod)
        ' Clearing first also clears the current selection, so callers read the old period before
        ' calling this.
        Items.Clear()
        If mcolPeriods Is Nothing Then Exit Sub
        Dim oTempPeriod As CPeriod
        ' Items follow the store's sorted order, not the order in which periods were added.
        For Each oTempPeriod In mcolPeriods.Values
            ' Periods not marked Analyze are shown only when ShowAll is set, as in Init.
            If Not (mbShowAll Or oTempPeriod.Analyze) Then Continue For
            If mbShort Then
                Items.Add(oTempPeriod.ShortDescription)
            Else
                Items.Add(oTempPeriod.Description)
            End If
        Next oTempPeriod
        ' Reselects by label. If the period is now hidden, the control is left with no selection.
        If Not oPeriod Is Nothing Then SetPeriod(oPeriod)
    End Sub

    ''' <summary>
    ''' Scans the store in order and returns the first period whose label, in the current long or
    ''' short form, equals the selected item text. Because the result depends on mbShort, it must be
    ''' read before that flag changes.
    ''' </summary>
    Private Function GetSelectedPeriod() As CPeriod
        If mcolPeriods Is Nothing Then Return Nothing
        For Each oPeriod As CPeriod In mcolPeriods.Values
            If mbShort Then
                If oPeriod.ShortDescription <> CStr(SelectedItem) Then
                    'Not this one, keep looking
                Else
                    Return oPeriod
                End If
            Else
                If oPeriod.Description <> CStr(SelectedItem) Then
                    'Not this one, keep looking
                Else
                    Return oPeriod
                End If
            End If
        Next oPeriod
        Return Nothing
    End Function

    Private Sub ctlCmbPC_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' Re-assigns the current width only when it is positive; a zero width is left alone.
            If Me.Width > 0 Then
                Me.Width = Me.Width
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Public ReadOnly Property Description() As String
        Get
            Dim sNativeError As String : sNativeError = String.Empty
        
            Try
                ' The raw selected label, in whichever form Short currently selects, not the
                ' period parsed from it.
                Description = CStr(SelectedItem)
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    Sub ResetCollection()
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' A new empty CPeriod serves as the IComparer that orders the list and detects
            ' duplicates. All earlier periods and items are dropped.
            mcolPeriods = New System.Collections.SortedList(New CPeriod)
            Items.Clear()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Sub AddPeriodicityCompression(ByVal oPeriod As CPeriod)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' Only the store changes. The item appears once Init, Add or a flag change rebuilds
            ' the list, and its Analyze flag is left as it came in.
            If Not PeriodExists(oPeriod) Then mcolPeriods.Add(oPeriod, oPeriod)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Sub AddALLPCs(ByVal colPeriods As System.Collections.SortedList)
        Dim sNativeError As String : sNativeError = String.Empty

        Dim oPeriod As CPeriod
        Try
            ' Only the values of the given list are used, and each is checked against the store's
            ' own comparer before it is stored.
            For Each oPeriod In colPeriods.Values
                AddPeriodicityCompression(oPeriod)
            Next oPeriod
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub
	
	Sub AddALLPCs(ByVal aoPeriods() As CPeriod)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            Dim oPeriod As CPeriod
            For Each oPeriod In aoPeriods
                AddPeriodicityCompression(oPeriod)
            Next oPeriod
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub
	
	''' <summary>
	''' Unlike ReloadPeriods, this does not clear Items first. A label that is already listed reuses
	''' its index instead of being added twice, so Init can be called again without duplicating
	''' entries.
	''' </summary>
	Sub Init(ByVal nSelectPeriodicity As EldeLin.enuPeriodicity, ByVal nSelectCompression As Integer)
        Dim sNativeError As String : sNativeError = String.Empty

        Dim oPeriod As CPeriod
        Dim sDescription As String
        Dim nIndex As Integer
        Try
            For Each oPeriod In mcolPeriods.Values
                If mbShowAll Or oPeriod.Analyze Then
                    ' The label form depends on Short at the time of the call. Calling Init before
                    ' setting Short lists the other form until a later reload.
                    sDescription = CStr(IIf(mbShort, oPeriod.ShortDescription, oPeriod.Description))
                    If Items.Count > 0 AndAlso Items.Contains(sDescription) Then
                        nIndex = Items.IndexOf(sDescription)
                    Else
                        nIndex = Items.Add(sDescription)
                    End If
                    ' Matches on the two fields rather than the comparer. If several shown periods
                    ' match, the last one wins; each assignment raises this control's
                    ' SelectedIndexChanged.
                    If oPeriod.Periodicity = nSelectPeriodicity AndAlso oPeriod.Compression = nSelectCompression Then
                        SelectedIndex = nIndex
                    End If
                End If
            Next oPeriod
            ' Falls back to the first item only when nothing is selected at all, so a selection
            ' left from an earlier call stays.
            If Items.Count > 0 AndAlso SelectedIndex = -1 Then SelectedIndex = 0
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Sub PeriodicityCompression(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
            ' A period that is not stored is ignored silently, and the current selection is kept.
            If Not mcolPeriods.ContainsKey(oPeriod) Then Exit Sub
            ' The stored instance is fetched so that its labels, not those of the temporary key,
            ' are compared with the items.
            oPeriod = mcolPeriods.Item(oPeriod)
            If mbShort Then
                SelectedItem = CStr(oPeriod.ShortDescription)
            Else
                SelectedItem = CStr(oPeriod.Description)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Private Sub ctlCmbPC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' The selected label is given to a fresh CPeriod through its description setter, and
            ' the pair is read back from that object rather than looked up in the store.
            Dim oPeriod As New CPeriod
            If mbShort Then
                oPeriod.ShortDescription = CStr(SelectedItem)
            Else
                oPeriod.Description = CStr(SelectedItem)
            End If
            ' The event is raised only when the parsed periodicity is neither -100 nor 255 and the
            ' compression is positive; otherwise the base click passes without it.
            If oPeriod.Periodicity <> -100 AndAlso oPeriod.Periodicity <> 255 AndAlso oPeriod.Compression > 0 Then
                RaiseEvent Click(Me, New ClickEventArgs(oPeriod.Periodicity, oPeriod.Compression))
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
	End Sub
	
	''' <summary>
	''' Also runs for selections made in code, such as in Init, SetPeriod and OnKeyPress, so
	''' subscribers see those changes as well.
	''' </summary>
	Private Sub ctlCmbPC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
        Dim sNativeError As String : sNativeError = String.Empty
        
        Try
            Dim oPeriod As New CPeriod
            If mbShort Then
                oPeriod.ShortDescription = CStr(SelectedItem)
            Else
                oPeriod.Description = CStr(SelectedItem)
            End If
            ' Same checks as the click handler, applied to the newly selected label.
            If oPeriod.Periodicity <> -100 AndAlso oPeriod.Periodicity <> 255 AndAlso oPeriod.Compression > 0 Then
                RaiseEvent SelectedIndexChanged(Me, New ClickEventArgs(oPeriod.Periodicity, oPeriod.Compression))
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
	End Sub
	
	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            Dim KeyCode As Short
            ' The key code is taken before the base call, so base handlers cannot alter the value
            ' compared below.
            KeyCode = CShort(e.KeyCode)
            MyBase.OnKeyDown(e)
            ' Both conditions must hold: with the control not editable, Delete (46) and Back (8)
            ' are marked handled so they cannot erase the text.
            If Not mbEditable Then If KeyCode = 46 Or KeyCode = 8 Then e.Handled = True
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub
	
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        'Set control size
        Dim sNativeError As String : sNativeError = String.Empty

        Try
            ' Parent is set first so that the anchor, size, location and dock copied next apply
            ' inside the other control's container, putting this control in its place.
            Parent = oControl.Parent
            Anchor = oControl.Anchor
            Size = oControl.Size
            Location = oControl.Location
            Dock = oControl.Dock
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

End Class
