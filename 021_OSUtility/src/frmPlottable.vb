''' <summary>
''' Hosts a plottable settings control in a dialog. Initialize, or InitializeFulcrum for an array of
''' fulcrum plot info, sizes the control from a placeholder label, loads it, and then lays out the
''' Close button and the form around the control's resulting size. Initialize also picks the form
''' title from the plottable's plot type. The control's symbol, parameter and display-setting change
''' events are all passed on as the single parameterless SettingsChanged event, so a listener learns
''' that something changed but not what.
''' </summary>
Public Class frmPlottable
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Raised on every change reported by the hosted control, while the dialog is still open.
    ''' </summary>
    Public Event SettingsChanged()

    Public Sub Initialize(ByVal oPlottable As EldeLin.CPlottableBase, _
                          ByVal nChartPeriodicity As EldeLin.enuPeriodicity, _
                          ByVal nChartCompression As Short, _
                          ByVal bEditParameters As Boolean, _
                          ByVal bEditSymbol As Boolean, _
                          ByVal bEditLineStyles As Boolean, _
                          ByVal colAllIndicators As SortedList(Of String, EldeLin.CPlottableBase))
        Dim sError As String = String.Empty

        Try
            ' The control must be sized from the placeholder label before it is loaded. The layout
            ' lines below read the control's Top and Height, so they must come after both calls.
            Me.ctlPlottableSettings1.SetControlSize(Me.lblctlPlottableSettings1)
            Me.ctlPlottableSettings1.Initialize(oPlottable, nChartPeriodicity, nChartCompression, bEditParameters, bEditSymbol, bEditLineStyles, colAllIndicators)

            ' Puts the Close button 4 pixels below the control's bottom edge. For example, a
            ' control at Top 8 with Height 300 places the button at Top 312.
            Me.cmdClose.Top = Me.ctlPlottableSettings1.Top + Me.ctlPlottableSettings1.Height + 4
            ' The form height adds the caption height and a 4-pixel margin to the button's bottom
            ' edge. With a 23-pixel button at Top 312 and a 30-pixel caption, this gives 312 + 23
            ' + 30 + 4 = 369.
            Me.Height = Me.cmdClose.Top + Me.cmdClose.Height + GetCaptionHeight(Me.FormBorderStyle) + 4
            ' The width is the control's width plus one fixed frame border on each side and a
            ' 6-pixel allowance.
            Me.Width = Me.ctlPlottableSettings1.Width + (2 * SystemInformation.FixedFrameBorderSize.Width) + 6

            Select Case oPlottable.PlotType
                Case EldeLin.enuPlotType.enuPlotTypeIndicator
                    ' HeatMap is tested before MarketVision, so an indicator with both flags set
                    ' gets the heatmap title.
                    If oPlottable.HeatMap Then
                        Me.Text = EldeLin.modLocalize.TL("Edit Heatmap Properties")
                    ElseIf oPlottable.MarketVision Then
                        Me.Text = EldeLin.modLocalize.TL("Edit MTVision Properties")
                    Else
                        Me.Text = EldeLin.modLocalize.TL("Edit Indicator Properties")
                    End If
                Case EldeLin.enuPlotType.enuPlotTypeStops
                    Me.Text = EldeLin.modLocalize.TL("Edit Stop Properties")
                Case EldeLin.enuPlotType.enuPlotTypeSystem
                    Me.Text = EldeLin.modLocalize.TL("Edit System Properties")
                Case EldeLin.enuPlotType.enuPlotTypePatterns
                    Me.Text = EldeLin.modLocalize.TL("Edit Pattern Properties")
                Case EldeLin.enuPlotType.enuPlotTypeMeasurement
                    Me.Text = EldeLin.modLocalize.TL("Edit Measurement Properties")
                ' Any plot type not listed here gets the generic title.
                Case Else
                    Me.Text = EldeLin.modLocalize.TL("Edit Plot Properties")
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    Public Sub InitializeFulcrum(ByVal atFulcrumInfo() As EldeLin.CPlottableBase.TypeFulcrumPlotInfo)
        Dim sError As String = String.Empty

        Try
            Me.ctlPlottableSettings1.SetControlSize(Me.lblctlPlottableSettings1)
            Me.ctlPlottableSettings1.InitializeFulcrum(atFulcrumInfo)

            ' Unlike Initialize, this path sets no width, so the form keeps the width it already
            ' had.
            Me.cmdClose.Top = Me.ctlPlottableSettings1.Top + Me.ctlPlottableSettings1.Height + 4
            Me.Height = Me.cmdClose.Top + Me.cmdClose.Height + GetCaptionHeight(Me.FormBorderStyle) + 4

            Me.Text = EldeLin.modLocalize.TL("Edit Fulcrum Properties")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub
    
    Protected Overrides Sub TranslateForm()

        Me.cmdClose.Text = EldeLin.modLocalize.TL("&Close")
        Me.ToolTip1.SetToolTip(Me.cmdClose, "Close the form")

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sError As String = String.Empty

        Try
            ' Closing only hides or ends the dialog. Changes have already been reported through
            ' SettingsChanged as they happened.
            Me.Close()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            ' Event handlers pass True as the last LogError argument, while Initialize and
            ' InitializeFulcrum pass False.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    Private Sub ctlPlottableSettings1_SymbolChanged() Handles ctlPlottableSettings1.SymbolChanged
        Dim sError As String = String.Empty

        Try
            RaiseEvent SettingsChanged()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The changed parameter index is dropped, so subscribers get no detail about which parameter
    ''' changed.
    ''' </summary>
    Private Sub ctlPlottableSettings1_ParamChanged(ByVal nParam As Integer) Handles ctlPlottableSettings1.ParamChanged
        Dim sError As String = String.Empty

        Try
            RaiseEvent SettingsChanged()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    Private Sub ctlPlottableSettings1_DisplaySettingsChanged() Handles ctlPlottableSettings1.DisplaySettingsChanged
        Dim sError As String = String.Empty

        Try
            RaiseEvent SettingsChanged()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

End Class
