''' <summary>
''' Dialog for editing a signal graph's stops and exits through an embedded ctlBlockStopsExits
''' control and showing the result on the owning picture. Initialize must run first: it stores the
''' signal, picture and data set, takes a snapshot of the signal's settings bytes and sets up the
''' stops control. Apply and Set as Default go through SaveSettings, which copies the control's
''' stops and parameters into the signal only when the control reports changes. Apply then redraws
''' the picture, and Set as Default stores the signal's settings as the default for signal graphs.
''' Cancel writes the snapshot back when the control reports changes.
''' </summary>
Public Class frmSignalWithStopsSettings
    Inherits EldeLin.frmBase

    Private moSignal As EldeLin.IOTGraph
    Private moPicture As EldeLin.IOTPicture
    Private mdsData As DataSet
    ''' <summary>
    ''' Settings bytes captured in Initialize before any edit, which Cancel writes back to undo
    ''' changes already pushed into the signal.
    ''' </summary>
    Private moOrigSettings() As Byte

    ''' <summary>
    ''' Refreshed from ctlStops.DataChanged by SaveSettings and Cancel; Apply redraws only when it
    ''' is True.
    ''' </summary>
    Private mbSettingsChanged As Boolean
    Private ctlStops As New ctlBlockStopsExits

#Region "Form Methods"

    Protected Overrides Sub TranslateForm()
        cmdOK.Text = EldeLin.modLocalize.TL("&OK")
        cmdCancel.Text = EldeLin.modLocalize.TL("&Cancel")
        cmdSetAsDefault.Text = EldeLin.modLocalize.TL("Set as &Default")
        cmdApply.Text = EldeLin.modLocalize.TL("&Apply")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Dim sNativeException As String = String.Empty
        Try

            ' Cancel restores the snapshot whenever the control reports changed data, whether or
            ' not Apply has pushed those changes into the signal.
            mbSettingsChanged = ctlStops.DataChanged
            If mbSettingsChanged Then
                moSignal.SetSettings(moOrigSettings)

                'restore the settings
                moPicture.GraphChange(moSignal)
                moPicture.Refresh()
            End If

            Me.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException)
        End Try
    End Sub
    Private Sub cmdSetAsDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSetAsDefault.Click
        Dim sNativeException As String = String.Empty
        Try

            'save the stops settings
            SaveSettings()

            'set the settings as default
            moPicture.SetDefaultSettings(EldeLin.enuGraphType.enuGraphTypeSignal, moSignal.GetSettings)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException)
        End Try
    End Sub
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Dim sNativeException As String = String.Empty
        Try

            'save the stops settings
            SaveSettings()

            'apply the stop settings
            If mbSettingsChanged Then
                ' SaveSettings has just set mbSettingsChanged, so the picture is redrawn only when
                ' new stops data was written to the signal.
                moPicture.GraphChange(moSignal)
                moPicture.Refresh()
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException)
        End Try
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' The hidden label only marks where the stops control goes and how large it is.
        ctlStops.SetControlSize(lblctlStops)
        Me.lblctlStops.Visible = False
    End Sub

#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Call this before the form's buttons are used, because Cancel and SaveSettings depend on
    ''' moSignal, moPicture, moOrigSettings and mdsData being set here.
    ''' </summary>
    Friend Shadows Sub Initialize(ByVal oSignal As EldeLin.IOTGraph, ByVal oPicture As EldeLin.IOTPicture, ByVal nExitExecution As CBlockStops.enumExitExecution, ByVal nOptimizeExitsBy As EldeLin.enuCalculationType, ByVal dtStops As DataTable, ByVal dtParameters As DataTable, ByVal dsData As DataSet)

        'set the signal and picture from the one we have been passed
        moSignal = oSignal
        moPicture = oPicture

        'get the current, before changes, settings
        moOrigSettings = oSignal.GetSettings

        'set the data
        mdsData = dsData

        'set the parent and anchor
        ctlStops.Parent = Me
        ' Anchoring on all four sides makes the stops control resize with the form.
        ctlStops.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        'initialize the stops control
        Call ctlStops.Initialize(nExitExecution, nOptimizeExitsBy, dtStops, dtParameters, False, True, Nothing)

    End Sub
    ''' <summary>
    ''' Reads the exit execution and optimize-by choices back from the stops control into the
    ''' caller's variables.
    ''' </summary>
    Friend Shadows Sub GetValues(ByRef nExitExecution As CBlockStops.enumExitExecution, ByRef nOptimizeExitsBy As EldeLin.enuCalculationType)

        Call ctlStops.GetValues(nExitExecution, nOptimizeExitsBy)

    End Sub


#End Region

#Region "Private Methods"
    ''' <summary>
    ''' this will save the settings from the stops control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveSettings()
        'save data in stops control
        mbSettingsChanged = ctlStops.DataChanged

        'if changed the save the stops-parameters data to the settings, stops, parameters or data objects
        If mbSettingsChanged Then _
            CType(moSignal, CSignalWithStops).SetStopsData(ctlStops.Stops, ctlStops.Parameters, mdsData)

    End Sub

#End Region

End Class
