' Hosts a formula text editor beside a building-blocks panel and a row of operator buttons, lets
' the user edit a formula and optionally pick a symbol, timeframe and trading session, and reports
' the outcome to its owner through six events. Each event carries a fresh FormulaBuilderEventArgs
' built from the current properties. Callers construct the form and then call one of the
' Initialize overloads, all of which end in Initialize(title, userType); that overload restores
' layout and insert options from the INI file and fills the timeframe list, and ChangeToSaveUI or
' ChangeToRegularUI can then swap the button set. msAppliedFormulaText holds the last applied
' text: the FormulaText setter, OK and Apply update it, DocumentChanged compares against it to
' enable Apply, and Closing compares against it to decide whether to prompt. When the form really
' closes, the quick-insert handlers are detached and the options are written back to the same INI
' file.
#Region "Imports"

Imports System.ComponentModel
Imports Editor
Imports Editor.Document
Imports OSLanguage
Imports EldeLin
Imports OSUtility

#End Region

Partial Public Class frmFormulaBuilder
    Inherits frmBase

#Region "Native_Method_Declares"

#End Region

    ''' <summary>
    ''' Raised by both cmdApply and cmdSymbolPos through cmdApply_Click. Every event here is raised
    ''' with arguments built at that moment from FormulaText, Description, IsDirty, Symbol,
    ''' Timeframe, UseCurrentSessionOnly and TradingSession.
    ''' </summary>
    Public Event ApplyButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    ''' <summary>
    ''' Raised by cmdOK and also by Closing when the user answers Yes to the apply-changes prompt.
    ''' </summary>
    Public Event OKButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    ''' <summary>
    ''' Raised by cmdCancel and also by Closing when the user answers No to the apply-changes
    ''' prompt.
    ''' </summary>
    Public Event CancelButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    ''' <summary>
    ''' Raised only when the formula text is not blank after trimming.
    ''' </summary>
    Public Event SaveToLibraryClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    ''' <summary>
    ''' Raised by cmdSaveAs only when its caption equals TL("Save"); any other caption raises
    ''' SaveAsButtonClick instead.
    ''' </summary>
    Public Event SaveButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)
    Public Event SaveAsButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs)

#Region "Member_Variables"

    ''' <summary>
    ''' Declared WithEvents so the DocumentChanged and Changed handlers below bind to it. It is
    ''' created in code by AddEditorControl rather than by the designer, so it is Nothing until the
    ''' constructor has run.
    ''' </summary>
    Private WithEvents txtTechnicalFormulaIDE As TextEditorControl

    Dim mnDeactiveFlag As Integer

    ''' <summary>
    ''' Last formula text the owner was given as applied. It starts as an empty string rather than
    ''' Nothing so the Length check in DocumentChanged and the Trim in Closing work before anything
    ''' is applied.
    ''' </summary>
    Dim msAppliedFormulaText As String = ""
    ''' <summary>
    ''' Backing value for Description, kept in step with txtDescription by its TextChanged handler;
    ''' Initialize resets it to an empty string.
    ''' </summary>
    Dim msDescription As String
    ''' <summary>
    ''' Set by editor changes, inserted building blocks and a changed symbol; cleared only at the
    ''' end of Initialize or through the IsDirty setter, so Apply and OK do not reset it.
    ''' </summary>
    Dim mbIsDirty As Boolean
    ''' <summary>
    ''' When True, Closing skips the changed-text comparison and the prompt. cmdCancel sets it
    ''' before closing.
    ''' </summary>
    Dim mbCloseNoMessage As Boolean
    Dim mbLongCondition As Boolean
    ''' <summary>
    ''' Built from UserAppPath once per instance. The form's own settings and
    ''' ctlBuildingBlocks.SaveSettings both use this same file.
    ''' </summary>
    Dim msINI_PATH As String = UserAppPath & "\OmniScanRT.otd"

    ''' <summary>
    ''' Changed through the Symbol property, including by the symbol dialog in cmdSymbol_Click.
    ''' </summary>
    Dim msSymbol As String
    ''' <summary>
    ''' List supplied by InitializeWithTimeframes. When it is Nothing, Initialize hides the
    ''' timeframe controls and may collapse the settings frame.
    ''' </summary>
    Dim moTimeframes As IList(Of CPeriod)
    ''' <summary>
    ''' Current timeframe. Initialize and the combo's SelectedIndexChanged handler replace it with
    ''' the matching instance from moTimeframes.
    ''' </summary>
    Dim moTimeframe As CPeriod

#End Region

    ''' <summary>
    ''' The form with its formula editor in place.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent because the editor is added to grpTechnicalFormula and
        ' sized from lblEditorSizePrimary, and both exist only after the designer code has run.
        AddEditorControl()
    End Sub

#Region "Overrides"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Control whether the form allows the ability to apply changes to the formula
    ''' </summary>
    ''' <value>An indicator as to whether changes should be allowed to the formula</value>
    ''' <returns>An indicator as to whether changes should be allowed to the formula</returns>
    ''' <remarks>
    ''' </remarks>
    Public Property SetApplyButton() As Boolean

        Get
            ' Every getter in this region follows the same pattern. The Catch has a When filter
            ' that calls FilterNativeException with the exception pointers, and only exceptions
            ' the filter accepts are caught. Those are logged with sNativeStack appended, and the
            ' getter then returns its type's default value. Any other exception propagates to the
            ' caller.
            Dim sNativeStack As String = String.Empty

            Try
                SetApplyButton = cmdApply.Enabled

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            ' DocumentChanged recomputes cmdApply.Enabled on every document change, so a value set
            ' here lasts only until the next edit.
            cmdApply.Enabled = Value

        End Set

    End Property

    ''' <summary>
    ''' Control whether the form allows long conditions (> MAX_CONDITION_ELEMENTS)
    ''' </summary>
    ''' <value>Value to allow or deny</value>
    ''' <returns>Value to allow or deny</returns>
    ''' <remarks>
    ''' </remarks>
    Public Property LongCondition() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                LongCondition = mbLongCondition

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            mbLongCondition = Value

        End Set

    End Property

    ''' <summary>
    ''' Text for the formula.
    ''' </summary>
    ''' <value>A value corresponding to the Formula Text</value>
    ''' <returns>A value corresponding to the Formula Text</returns>
    ''' <remarks>
    ''' This control is normally known to the outside world as "Event Condition"
    ''' The control is named as it is for legacy reasons
    ''' </remarks>
    Public Property FormulaText() As String

        Get
            Dim sNativeStack As String = String.Empty

            Try
                FormulaText = txtTechnicalFormulaIDE.Text

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As String)

            ' The applied text is recorded before the editor is filled, so any DocumentChanged
            ' raised by the assignment compares equal and leaves Apply disabled. For the same
            ' reason, Closing sees no pending change for text set this way.
            msAppliedFormulaText = Value

            txtTechnicalFormulaIDE.Text = Value

        End Set

    End Property

    ''' <summary>
    ''' Text for the description
    ''' </summary>
    ''' <value>A value corresponding to the description text of the formula</value>
    ''' <returns>A value corresponding to the description of the formula</returns>
    ''' <remarks>
    ''' This is used when saving the formula in the Formula Bank
    ''' </remarks>
    Public Property Description() As String

        Get
            Dim sNativeStack As String = String.Empty

            Try
                Description = msDescription

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As String)

            txtDescription.Text = Value
            ' msDescription is the value returned by the getter and carried in every event's
            ' arguments.
            msDescription = Value

        End Set

    End Property

    Public Property ShowSaveToLibraryButton() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                ShowSaveToLibraryButton = cmdSaveToLibrary.Visible

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            ' ChangeToSaveUI and ChangeToRegularUI both hide this button regardless of the value
            ' set here.
            cmdSaveToLibrary.Visible = Value

        End Set

    End Property

    Public Property ShowTimeframes() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                ShowTimeframes = cmbTimeframe.Visible

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            ' The label and the combo are always shown or hidden together.
            cmbTimeframe.Visible = Value
            lblTimeframe.Visible = Value

        End Set

    End Property

    Public Property ShowSymbolButton() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                ShowSymbolButton = cmdSymbol.Visible

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            cmdSymbol.Visible = Value
            ' When the symbol button is hidden, the timeframe label takes the button's left
            ' position and the combo sits 10 pixels right of the label. Setting the property back
            ' to True does not restore the old positions.
            If Value = False Then
                Me.lblTimeframe.Left = Me.cmdSymbol.Left
                Me.cmbTimeframe.Left = Me.lblTimeframe.Right + 10
            End If

        End Set

    End Property

    Public Property ShowApplyButton() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                ShowApplyButton = cmdApply.Visible

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            cmdApply.Visible = Value

        End Set

    End Property

    ''' <summary>
    ''' Allows the User to detect whether the FormulaText has been modified since the form was first showed.
    ''' </summary>
    ''' <value>A value of True or False for whether the contents have been modified</value>
    ''' <returns>A value of True or False for whether the contents have been modified</returns>
    ''' <remarks>
    ''' </remarks>
    Public Property IsDirty() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                IsDirty = mbIsDirty

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            mbIsDirty = Value

        End Set

    End Property

    ''' <summary>
    ''' Gets/sets the Symbol that will be used for evaluation
    ''' </summary>
    ''' <value>Symbol</value>
    ''' <returns>Symbol</returns>
    ''' <remarks></remarks>
    Public Property Symbol() As String

        Get
            Dim sNativeStack As String = String.Empty

            Try
                Symbol = msSymbol

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As String)

            msSymbol = Value

        End Set

    End Property

    ''' <summary>
    ''' Gets/sets the Timeframe that will be used for evaluation
    ''' </summary>
    ''' <value>Timeframe</value>
    ''' <returns>Timeframe</returns>
    ''' <remarks></remarks>
    Public Property Timeframe() As CPeriod

        Get
            Dim sNativeStack As String = String.Empty

            Try
                Timeframe = moTimeframe

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As CPeriod)

            moTimeframe = Value

        End Set

    End Property

    ''' <summary>
    ''' Gets whether only the currrent session should be used for evaluation
    ''' </summary>
    ''' <value>Boolean flag indicating whether only the currrent session should be used for evaluation</value>
    ''' <returns>Boolean flag indicating whether only the currrent session should be used for evaluation</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UseCurrentSessionOnly() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                UseCurrentSessionOnly = chkCurrentSessionOnly.Checked

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Gets the market session for evaluation
    ''' </summary>
    ''' <value>Trading Session</value>
    ''' <returns>Trading Session</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TradingSession() As enuTradingSession

        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Pre-market is tested first, then post-market. Any other state, including no
                ' option checked at all, yields enuRTH.
                If Me.optPreMarket.Checked = True Then
                    Return enuTradingSession.enuPreMarket
                ElseIf Me.optPostMarket.Checked = True Then
                    Return enuTradingSession.enuPostMarket
                Else
                    TradingSession = enuTradingSession.enuRTH
                End If

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Property SkipMessageOnClose() As Boolean

        Get
            Dim sNativeStack As String = String.Empty

            Try
                SkipMessageOnClose = mbCloseNoMessage

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            mbCloseNoMessage = Value

        End Set

    End Property

#End Region

#Region "Methods"

#Region "Initialization"

    ''' <summary>
    ''' Initializes the Form with the given information
    ''' </summary>
    Public Sub InitializeWithTimeframes(ByVal sFormTitle As String, _
                                        ByVal sFormulaText As String, _
                                        ByVal bShowSaveToLibraryButton As Boolean, _
                                        ByVal oTimeframes As IList(Of CPeriod), _
                                        ByVal oCurrentTimeframe As CPeriod, _
                                        ByVal bUseCurrentSessionOnly As Boolean, _
                                        ByVal nMarketSession As EldeLin.enuTradingSession, _
                                        ByVal enuUserType As Editor.Enums.UserType)

        Dim sNativeStack As String = String.Empty

        Try
            ' These fields are stored before calling Initialize because Initialize reads
            ' moTimeframes and moTimeframe to fill and select the timeframe combo.
            moTimeframes = oTimeframes
            moTimeframe = oCurrentTimeframe

            'UI related setting for session info
            Me.chkCurrentSessionOnly.Visible = True
            Me.pnlTradingSession.Visible = True

            ' In this mode the symbol button stays visible but cannot be used.
            Me.cmdSymbol.Enabled = False

            ' This only takes effect if the session option handlers below leave the check box
            ' enabled; they enable it for RTH and disable it for pre- and post-market.
            Me.chkCurrentSessionOnly.Checked = bUseCurrentSessionOnly

            ' Each assignment can raise the matching CheckedChanged handler, which enables or
            ' disables chkCurrentSessionOnly. If nMarketSession matches none of the three values,
            ' no option is checked and TradingSession reports enuRTH.
            Me.optRTH.Checked = (nMarketSession = enuTradingSession.enuRTH)
            Me.optPreMarket.Checked = (nMarketSession = enuTradingSession.enuPreMarket)
            Me.optPostMarket.Checked = (nMarketSession = enuTradingSession.enuPostMarket)

            ' The timeframe flag is True exactly when a list was supplied. The form title, formula
            ' text and library-button choice pass straight through.
            Initialize(sFormTitle, sFormulaText, bShowSaveToLibraryButton, oTimeframes IsNot Nothing, enuUserType)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub Initialize(ByVal sFormTitle As String, _
                          ByVal sFormulaText As String, _
                          ByVal bShowSaveToLibraryButton As Boolean)

        Dim sNativeStack As String = String.Empty

        Try
            ' This overload shows no timeframes and uses the Master user type.
            Initialize(sFormTitle, sFormulaText, bShowSaveToLibraryButton, False, _
                       Editor.Enums.UserType.Master)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub Initialize(ByVal sFormTitle As String)

        Dim sNativeStack As String = String.Empty

        Try
            ' This overload uses the EndUser type and leaves the formula text, library button and
            ' timeframe visibility as they already are.
            Initialize(sFormTitle, Editor.Enums.UserType.EndUser)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub Initialize(ByVal sFormTitle As String, _
                          ByVal sFormulaText As String, _
                          ByVal bShowSaveToLibraryButton As Boolean, _
                          ByVal bShowTimeframes As Boolean, _
                          ByVal enuUserType As Editor.Enums.UserType)

        Dim sNativeStack As String = String.Empty

        Try
            ' Setting FormulaText also records it as the applied text, so the formula starts with
            ' Apply disabled and no close prompt.
            FormulaText = sFormulaText
            ShowSaveToLibraryButton = bShowSaveToLibraryButton
            ' Initialize(title, userType) recomputes ShowTimeframes from moTimeframes, so the
            ' value set here is replaced there.
            ShowTimeframes = bShowTimeframes

            Initialize(sFormTitle, enuUserType)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Initializes the Form with the given information
    ''' </summary>
    Public Sub Initialize(ByVal sFormTitle As String, _
                          ByVal enuUserType As Editor.Enums.UserType)

        Dim sNativeStack As String = String.Empty

        Try
            Dim objIni As CIni
            Dim bHidTechnicalFormulaGroupBox As Boolean      'Indicates if the Technical Formula Section Correctly Hid the Technical Formula Group Box
            Dim sCategory As String
            Dim nIndex As Integer

            ' The same file and section names are read here and written back by SaveSettings when
            ' the form closes.
            objIni = New CIni(msINI_PATH, "INI")

            ' Restore the position of the form
            objIni.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)

            ' True while grpTechnicalFormula still sits below fraSettings. After the groups have
            ' been moved up once, the tops are equal and this is False, so a repeated Initialize
            ' does not move and grow the groups a second time.
            bHidTechnicalFormulaGroupBox = Not (grpTechnicalFormula.Top = fraSettings.Top)

            ' These keys match the ones SaveSettings writes, so each option returns as the user
            ' last left it. Changing a Checked value here runs its CheckedChanged handler, which
            ' passes the option to ctlBuildingBlocks.
            chkLongNames.Checked = objIni.LoadData("FormulaBuilder", "InsertLongNames", False)
            chkInsertParams.Checked = objIni.LoadData("FormulaBuilder", "InsertParams", True)
            chkCodeOnly.Checked = objIni.LoadData("FormulaBuilder", "InsertCodeOnly", False)
            sCategory = objIni.LoadData("FormulaBuilder", "ToolboxCategory", "All")

            'Set Form Title and Language Dependent Text
            Me.Text = sFormTitle

            ' Going through the property also clears txtDescription.
            Me.Description = ""

            Me.ShowTimeframes = (moTimeframes IsNot Nothing)

            ' The combo is cleared first so that repeated Initialize calls do not add duplicate
            ' entries.
            Me.cmbTimeframe.Items.Clear()
            If moTimeframes IsNot Nothing Then
                For nIndex = 0 To moTimeframes.Count - 1
                    ' Each ListItem wraps the CPeriod itself with its DescriptionTL as display
                    ' text. cmbTimeframe_SelectedIndexChanged casts oData back to CPeriod.
                    Me.cmbTimeframe.Items.Add(New modAppUtils.ListItem(moTimeframes(nIndex), moTimeframes(nIndex).DescriptionTL))
                    ' Entries are matched by Periodicity and Compression, not by reference, and
                    ' the last matching entry wins. For example, if entry 2 has the same values as
                    ' the current timeframe, index 2 is selected, and the change handler replaces
                    ' moTimeframe with that list instance.
                    If moTimeframe IsNot Nothing AndAlso moTimeframe.Periodicity = moTimeframes(nIndex).Periodicity AndAlso moTimeframe.Compression = moTimeframes(nIndex).Compression Then
                        Me.cmbTimeframe.SelectedIndex = nIndex
                    End If
                Next

                ' If nothing matched, or no current timeframe was given, the first entry is
                ' selected, and through the change handler it becomes Timeframe.
                If Me.cmbTimeframe.SelectedIndex < 0 Then
                    Me.cmbTimeframe.SelectedIndex = 0
                End If
            ElseIf Me.ShowSymbolButton = False Then
                Me.fraSettings.Visible = False
                If bHidTechnicalFormulaGroupBox Then
                    Me.grpTechnicalFormula.Top = Me.fraSettings.Top
                    Me.grpTechnicalFormula.Height += Me.fraSettings.Height
                    Me.grpFormulaBuildingBlocks.Top = Me.fraSettings.Top
                    Me.grpFormulaBuildingBlocks.Height += Me.fraSettings.Height
                End If

            End If

            ' These handlers are paired with RemoveQuickInsertEventHandlers in the Closing
            ' handler.
            AddQuickInsertEventHandlers()

            ' The building blocks receive the saved category, the restored insert options and the
            ' INI path so that they can load their own settings from the same file.
            ctlBuildingBlocks.Initialize(sCategory, chkLongNames.Checked, chkInsertParams.Checked, msINI_PATH, _
                                         True, True, True, True, enuUserType)
            ' Called after ctlBuildingBlocks.Initialize so the category it tests has already been
            ' set from the saved value.
            CheckForCodeOnly()

            ' Cleared last so that whatever the earlier steps, including the FormulaText
            ' assignment in the five-parameter overload, marked as dirty does not count as a user
            ' change.
            mbIsDirty = False

            objIni.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Changes the mode of the form from initialization to One Time Save
    ''' </summary>
    Public Sub ChangeToSaveUI(ByVal sSaveButtonText As String, _
                              ByVal sSaveToolTip As String)

        Dim sNativeStack As String = String.Empty

        Try
            ' The hidden label lblEditorSizeSaveAs serves as the layout placeholder for the editor
            ' in this mode.
            ResizeEditorControl(txtTechnicalFormulaIDE, lblEditorSizeSaveAs)

            ' Hiding/showing the buttons
            txtDescription.Visible = True
            cmdSaveToLibrary.Visible = False
            cmdApply.Visible = False
            cmdOK.Visible = False
            cmdSaveAs.Visible = True
            ' cmdSaveAs_Click compares this caption with TL("Save"). Passing "Save" therefore
            ' makes the button raise SaveButtonClick, and any other text makes it raise
            ' SaveAsButtonClick.
            cmdSaveAs.Text = TL(sSaveButtonText)
            ToolTip1.SetToolTip(cmdSaveAs, TL(sSaveToolTip))
            lblDescription.Visible = True

            ' Pressing Enter now triggers cmdSaveAs instead of cmdOK.
            Me.AcceptButton = cmdSaveAs

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Changes the mode of the form from initialize to regular
    ''' </summary>
    Public Sub ChangeToRegularUI()

        Dim sNativeStack As String = String.Empty

        Try
            ' The editor returns to the bounds of lblEditorSizePrimary, the same placeholder used
            ' when it was first created.
            ResizeEditorControl(txtTechnicalFormulaIDE, lblEditorSizePrimary)

            ' Hiding/showing the buttons
            txtDescription.Visible = False
            cmdSaveToLibrary.Visible = False
            cmdApply.Visible = True
            cmdOK.Visible = True
            cmdSaveAs.Visible = False
            lblDescription.Visible = False

            ' Pressing Enter triggers cmdOK again.
            Me.AcceptButton = cmdOK

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Private Sub AddEditorControl()
        ' The guard ensures that at most one editor is ever created and added to the group box.
        If txtTechnicalFormulaIDE Is Nothing Then
            txtTechnicalFormulaIDE = New TextEditorControl(True, modAppUtils.AppPath, msLanguageDll, True, True)
            grpTechnicalFormula.Controls.Add(txtTechnicalFormulaIDE)
            ' The editor is sized and configured before it is shown.
            InitializeEditorControl(txtTechnicalFormulaIDE, lblEditorSizePrimary)
            txtTechnicalFormulaIDE.Show()
        End If
    End Sub

    ''' <summary>
    ''' Sets up the controls properties for the Technical Formula Editor
    ''' </summary>
    ''' <param name="txtIDEControl">Editor Control to be set up</param>
    ''' <param name="lblSizeGuide">Label to be used to guide the size</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, _
                                       ByRef lblSizeGuide As Label)

        Dim sNativeStack As String = String.Empty

        Try
            With txtIDEControl
                ' Because the editor is anchored on all four sides, it keeps its margins inside
                ' grpTechnicalFormula as the form is resized after the initial placement.
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .AllowDrop = True
                .IsIconBarVisible = False
                ' Sizing comes before SetAutoScrollMargin because the margin is derived from the
                ' editor's Width and Height.
                ResizeEditorControl(txtIDEControl, lblSizeGuide)
                .ShowVRuler = True
                .TabStop = False
                .TextEditorProperties.VerticalRulerRow = 599
                .ShowHRuler = False
                .ShowVRuler = True
                .Intellisense()
                .ShowLineNumbers = False
                ' The margin is reset and then set to half the current size. For example, a 400 by
                ' 201 editor gets a margin of 200 by 100, because CInt rounds 100.5 to the even
                ' value.
                .AutoScrollMargin = New System.Drawing.Size(0, 0)
                .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))
            End With

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub ResizeEditorControl(ByRef txtIDEControl As TextEditorControl, _
                                   ByRef lblSizeGuide As Label)

        Dim sNativeStack As String = String.Empty

        Try
            With txtIDEControl
                ' Location and Size are copied unchanged from the label, so they are read in the
                ' coordinates of the editor's parent group box.
                .Location = lblSizeGuide.Location
                .Size = lblSizeGuide.Size
            End With

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Private Sub AddQuickInsertEventHandlers()
        ' All eleven operator buttons share QuickInsert, which inserts the button's own caption
        ' text into the formula.
        AddHandler cmdAdd.Click, AddressOf QuickInsert
        AddHandler cmdSubtract.Click, AddressOf QuickInsert
        AddHandler cmdMultiply.Click, AddressOf QuickInsert
        AddHandler cmdDivide.Click, AddressOf QuickInsert
        AddHandler cmdLessThan.Click, AddressOf QuickInsert
        AddHandler cmdLessThanEqual.Click, AddressOf QuickInsert
        AddHandler cmdEquals.Click, AddressOf QuickInsert
        AddHandler cmdGreaterThanEqual.Click, AddressOf QuickInsert
        AddHandler cmdGreaterThan.Click, AddressOf QuickInsert
        AddHandler cmdAND.Click, AddressOf QuickInsert
        AddHandler cmdOR.Click, AddressOf QuickInsert
    End Sub

    Private Sub RemoveQuickInsertEventHandlers()
        ' This list must mirror AddQuickInsertEventHandlers exactly so that every handler attached
        ' there is detached here.
        RemoveHandler cmdAdd.Click, AddressOf QuickInsert
        RemoveHandler cmdSubtract.Click, AddressOf QuickInsert
        RemoveHandler cmdMultiply.Click, AddressOf QuickInsert
        RemoveHandler cmdDivide.Click, AddressOf QuickInsert
        RemoveHandler cmdLessThan.Click, AddressOf QuickInsert
        RemoveHandler cmdLessThanEqual.Click, AddressOf QuickInsert
        RemoveHandler cmdEquals.Click, AddressOf QuickInsert
        RemoveHandler cmdGreaterThanEqual.Click, AddressOf QuickInsert
        RemoveHandler cmdGreaterThan.Click, AddressOf QuickInsert
        RemoveHandler cmdAND.Click, AddressOf QuickInsert
        RemoveHandler cmdOR.Click, AddressOf QuickInsert
    End Sub

    Public Function AddBuildingBlocks(ByRef colFormulaBuildingBlocks As SortedList) As Boolean

        Dim sNativeStack As String = String.Empty

        Try
            ' The collection is passed through unchanged to the building-blocks control.
            ctlBuildingBlocks.AddBuildingBlocks(colFormulaBuildingBlocks)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Private Sub QuickInsert(ByVal sender As Object, _
                            ByVal e As EventArgs)

        Dim sNativeStack As String = String.Empty

        Try
            Dim oClickedButton As Button

            ' Only Buttons are wired to this handler. The inserted text is whatever caption the
            ' clicked button shows.
            oClickedButton = CType(sender, Button)
            InsertBuildingBlock(oClickedButton.Text)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub InsertBuildingBlock(ByVal sInsertText As String)

        ' Shared by the operator buttons and the building-blocks insert paths. After inserting, it
        ' returns focus to the editor so the user can keep typing, and it marks the form dirty
        ' directly instead of relying on the editor's Changed event.
        txtTechnicalFormulaIDE.InsertText(sInsertText)

        txtTechnicalFormulaIDE.Focus()

        IsDirty = True

    End Sub

    ''' <summary>
    ''' There is no Try block here, so exceptions propagate to the Closing handler, which calls this
    ''' method.
    ''' </summary>
    Private Sub SaveSettings()

        Dim objIni As CIni

        objIni = New CIni(msINI_PATH, "INI")

        ' Save the position
        objIni.SaveFormPosition(Me, Name)

        ' These keys and the section name must match the ones Initialize reads.
        objIni.SaveData("FormulaBuilder", "InsertLongNames", chkLongNames.Checked)
        objIni.SaveData("FormulaBuilder", "InsertParams", chkInsertParams.Checked)
        objIni.SaveData("FormulaBuilder", "InsertCodeOnly", chkCodeOnly.Checked)

        ' The category is taken from the control at close time, so the last category the user
        ' chose is restored next time.
        objIni.SaveData("FormulaBuilder", "ToolboxCategory", ctlBuildingBlocks.Category)
        objIni.Dispose()

        ' Save IG settings
        ctlBuildingBlocks.SaveSettings(msINI_PATH)

    End Sub

#End Region

#Region "Events"

    Private Sub txtTechnicalFormulaIDE_DocumentChanged(ByVal sender As Object, ByVal e As DocumentEventArgs) Handles txtTechnicalFormulaIDE.DocumentChanged

        Dim sNativeStack As String = String.Empty

        Try
            If e.Document.TextContent IsNot Nothing Then
                ' Apply is enabled only while the document differs from the last applied text. For
                ' example, with "A>B" applied, typing "A>B " enables Apply, and deleting the space
                ' disables it again.
                cmdApply.Enabled = (e.Document.TextContent.CompareTo(msAppliedFormulaText) <> 0)
            Else
                ' With no document text, Apply is enabled only if something non-empty had been
                ' applied, since clearing it would then be a change.
                cmdApply.Enabled = (msAppliedFormulaText.Length > 0)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub frmFormulaBuilder_Activated(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles Me.Activated

        Dim sNativeStack As String = String.Empty

        Try
            ' The editor receives focus each time the form is activated, so typing goes straight
            ' into the formula.
            txtTechnicalFormulaIDE.Focus()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub frmFormulaBuilder_Closing(ByVal sender As Object, _
                                          ByVal e As CancelEventArgs) Handles Me.Closing

        Dim sNativeStack As String = String.Empty

        Try
            Dim nDialogResult As DialogResult

            ' The texts are compared after trimming, so edits that only add or remove leading or
            ' trailing spaces do not trigger the prompt. For example, "A>B" against "A>B  " closes
            ' without asking.
            If mbCloseNoMessage = False Then
                If msAppliedFormulaText.Trim <> FormulaText.Trim Then
                    nDialogResult = MessageBox.Show(TL("Do you want to apply changes to this formula?"), Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    Select Case nDialogResult
                        Case Windows.Forms.DialogResult.Yes
                            ' Yes raises the same event as the OK button, but it does not update
                            ' msAppliedFormulaText.
                            RaiseEvent OKButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                        Case Windows.Forms.DialogResult.No
                            RaiseEvent CancelButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
                            Me.DialogResult = Windows.Forms.DialogResult.Cancel
                        ' Cancelling the close keeps the form open. Exit Sub then skips handler
                        ' removal and SaveSettings, so those run only when the form actually
                        ' closes.
                        Case Windows.Forms.DialogResult.Cancel
                            e.Cancel = True
                            Me.DialogResult = Windows.Forms.DialogResult.None
                            Me.txtTechnicalFormulaIDE.Focus()
                            Exit Sub
                    End Select
                End If
            End If

            ' This is reached when no prompt was needed or the user answered Yes or No.
            RemoveQuickInsertEventHandlers()

            SaveSettings()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

        Dim sNativeStack As String = String.Empty

        Try
            ' Keys.Tab compared with KeyData matches only a plain Tab with no modifiers, so
            ' Shift+Tab is not handled here. Tab is left alone while the editor is active so that
            ' it stays in the editor. Otherwise focus moves forward among tab stops, including
            ' nested controls, and wraps at the end.
            If e.KeyData = Keys.Tab And Me.ActiveControl IsNot txtTechnicalFormulaIDE Then
                ' PT17407 - I added this here because some challenges with keyboard shortcuts and stepping through controls, 
                ' especially the move by word command (CTRL-Left arrow).  It steps out of the editor when you hit the right 
                ' arrow key instead of breaking at each word.  So I'm forcing the form to use Tab only, no matter how forms 
                ' designer is set up
                Call SelectNextControl(Me.ActiveControl, True, True, False, True)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sNativeStack As String = String.Empty
        ' The previous applied text is captured before the inner Try so it can be restored if the
        ' event handler fails.
        Dim sAppliedBefore As String = msAppliedFormulaText

        Try
            Try
                ' The form is disabled while the owner handles the event so it cannot be clicked
                ' again. The Finally block re-enables it even if the handler throws.
                Me.Enabled = False

                ' The text is recorded before the event is raised, so if the owner closes the form
                ' from its handler, Closing finds no pending change and does not prompt.
                msAppliedFormulaText = FormulaText

                RaiseEvent OKButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

            Catch ex As Exception
                ' On failure the earlier applied text is restored, so the edit still counts as
                ' unapplied for Apply and for the close prompt.
                msAppliedFormulaText = sAppliedBefore
                LogError(ex, Err.Number, Err.Description, ex.StackTrace, True)

            Finally
                Me.Enabled = True
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdSymbolPos.Click, cmdApply.Click

        Dim sNativeStack As String = String.Empty

        Try
            Try
                Me.Enabled = False

                RaiseEvent ApplyButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

                ' Unlike OK, the applied text is recorded only after the handler returns. If the
                ' handler throws, this line is skipped and the text still counts as unapplied.
                msAppliedFormulaText = FormulaText

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, ex.StackTrace, True)

            Finally
                Me.Enabled = True
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sNativeStack As String = String.Empty

        Try
            ' Setting the flag before hiding makes the later Closing skip the apply-changes
            ' prompt.
            mbCloseNoMessage = True
            ' DialogResult is set before the event is raised, so a handler reading it already sees
            ' Cancel.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            RaiseEvent CancelButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
            Me.Hide()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdSaveToLibrary_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles cmdSaveToLibrary.Click

        Dim sNativeStack As String = String.Empty

        Try
            ' Blank or whitespace-only formulas are refused, and the editor gets focus back
            ' instead.
            If FormulaText.Trim.Length = 0 Then
                MessageBox.Show("The formula text must not be empty when saving.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtTechnicalFormulaIDE.Focus()
                Exit Sub
            End If

            RaiseEvent SaveToLibraryClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub txtDescription_TextChanged(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles txtDescription.TextChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' Going through the property keeps msDescription in step; the setter also writes the
            ' same text back into txtDescription.
            Description = txtDescription.Text

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The chosen timeframe becomes the one the formula is evaluated on (Timeframe).
    ''' </summary>
    Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) Handles cmbTimeframe.SelectedIndexChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' SelectedIndex is -1 when nothing is selected, for example after Items.Clear, so the
            ' guard avoids casting a Nothing item.
            If cmbTimeframe.SelectedIndex >= 0 Then
                Timeframe = DirectCast(DirectCast(cmbTimeframe.SelectedItem, modAppUtils.ListItem).oData, CPeriod)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdSaveAs.Click

        Dim sNativeStack As String = String.Empty

        Try
            ' This is the same blank-formula check used for saving to the library.
            If FormulaText.Trim.Length = 0 Then
                MessageBox.Show("The formula text must not be empty when saving.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtTechnicalFormulaIDE.Focus()
                Exit Sub
            End If

            ' The caption picks the event. Exactly the translated "Save" (case-sensitive) raises
            ' SaveButtonClick. Any other caption, as set through ChangeToSaveUI, raises
            ' SaveAsButtonClick with the dirty flag forced to True.
            If String.Compare(cmdSaveAs.Text, TL("Save")) <> 0 Then
                RaiseEvent SaveAsButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, True, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
            Else
                RaiseEvent SaveButtonClick(Me, New FormulaBuilderEventArgs(FormulaText, Description, IsDirty, Symbol, Timeframe, UseCurrentSessionOnly, TradingSession))
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub txtTechnicalFormulaIDE_Changed(ByVal sender As Object, _
                                               ByVal e As EventArgs) Handles txtTechnicalFormulaIDE.Changed

        Dim sNativeStack As String = String.Empty

        Try
            ' Any editor change marks the form dirty. Because Apply and OK do not clear the flag,
            ' IsDirty in the event arguments means changed since Initialize, not since the last
            ' apply.
            IsDirty = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub ctlBuildingBlocks_InsertSelectedBlock(ByVal sender As Object, _
                                                      ByVal e As EventArgs) _
            Handles ctlBuildingBlocks.InsertSelectedBlock

        Dim sNativeStack As String = String.Empty

        Try
            ' The text comes from ctlBuildingBlocks.InsertText, whose form follows the long-name,
            ' parameter and code-only options forwarded below.
            InsertBuildingBlock(ctlBuildingBlocks.InsertText)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdInsertBlock_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles cmdInsertBlock.Click

        Dim sNativeStack As String = String.Empty

        Try
            ' The Insert button uses the same path as the control's own InsertSelectedBlock event.
            InsertBuildingBlock(ctlBuildingBlocks.InsertText)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub chkLongNames_CheckedChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles chkLongNames.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' Runs whenever the check box changes, including when Initialize restores the saved
            ' value.
            ctlBuildingBlocks.InsertLongNames = chkLongNames.Checked

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub chkInsertParams_CheckedChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) Handles chkInsertParams.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' Runs whenever the check box changes, including when Initialize restores the saved
            ' value.
            ctlBuildingBlocks.InsertParameters = chkInsertParams.Checked

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub chkCodeOnly_CheckedChanged(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles chkCodeOnly.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' ctlBuildingBlocks.Initialize is not given this option, so the control learns it only
            ' through this handler.
            ctlBuildingBlocks.InsertCodeOnly = chkCodeOnly.Checked

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdSymbol_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdSymbol.Click

        Dim sNativeStack As String = String.Empty

        Try
            Dim fInput As frmSymbolsInput

            ' The dialog opens with the current symbol filled in.
            fInput = New frmSymbolsInput(Symbol)

            If fInput.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The dirty flag is raised only by an actual change and is never lowered here. For
                ' example, "ABC" to "ABC" leaves it unchanged, while "ABC" to "XYZ" sets it.
                IsDirty = IsDirty OrElse (Symbol <> fInput.Symbol)
                Symbol = fInput.Symbol
            End If

            ' Close and Dispose run whatever the dialog result was.
            fInput.Close()
            fInput.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub ctlBuildingBlocks_CategoryChanged(ByVal sNewCategory As String) _
            Handles ctlBuildingBlocks.CategoryChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' The code-only option depends on the category, so it is re-evaluated each time the
            ' category changes.
            CheckForCodeOnly()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub CheckForCodeOnly()

        ' The comparison ignores case, so the code-only check box appears only for the "Criteria
        ' Library" category in any casing. The control's column settings are refreshed afterwards.
        chkCodeOnly.Visible = (String.Compare(ctlBuildingBlocks.Category, "Criteria Library", True) = 0)
        ctlBuildingBlocks.CheckColumnSettings()

    End Sub

#End Region

#Region "Language_Translation"

    ''' <summary>
    ''' Captions and tooltips pass through TL. cmdSaveAs gets no caption here, because
    ''' ChangeToSaveUI sets it.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        'Translate the Button Text
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        cmdApply.Text = TL("Apply")
        cmdSaveToLibrary.Text = TL("Save To Libary")
        cmdInsertBlock.Text = TL("Insert")
        chkCodeOnly.Text = TL("Insert Code Only")
        chkInsertParams.Text = TL("Insert Parameters")
        chkLongNames.Text = TL("Insert Long Names")
        grpTechnicalFormula.Text = TL("Formula")
        grpFormulaBuildingBlocks.Text = TL("Insert Formula Building Blocks")

        'Tool Tips Translations
        ToolTip1.SetToolTip(cmdOK, TL("Apply the changes to the formula and close."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes to the formula and close."))
        ToolTip1.SetToolTip(cmdApply, TL("Apply changes to the formula."))
        ToolTip1.SetToolTip(cmdSaveToLibrary, TL("Save to the Criteria Library."))
        ToolTip1.SetToolTip(cmdInsertBlock, TL("Insert the selected Building Block into the current formula."))
        ' ChangeToSaveUI replaces this tooltip when it is called.
        ToolTip1.SetToolTip(cmdSaveAs, TL("Save the changes to the formula."))
        ToolTip1.SetToolTip(chkCodeOnly, TL("Check to add only the formula code instead of the named function."))
        ToolTip1.SetToolTip(chkInsertParams, TL("Check to insert the default parameters for Formula Building Blocks."))
        ToolTip1.SetToolTip(chkLongNames, TL("Check to insert the long name for Formula Building Blocks."))

    End Sub

#End Region

#End Region

    Private Sub optRTH_CheckedChanged(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles optRTH.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' RTH enables the current-session check box. This handler runs on both check and
            ' uncheck of the option.
            Me.chkCurrentSessionOnly.Enabled = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub optPreMarket_CheckedChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles optPreMarket.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' Pre-market disables the current-session check box. This handler runs on both check
            ' and uncheck of the option.
            Me.chkCurrentSessionOnly.Enabled = False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub optPostMarket_CheckedChanged(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) Handles optPostMarket.CheckedChanged

        Dim sNativeStack As String = String.Empty

        Try
            ' Post-market disables the current-session check box. This handler runs on both check
            ' and uncheck of the option.
            Me.chkCurrentSessionOnly.Enabled = False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

End Class
