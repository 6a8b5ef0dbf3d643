' Edits the colour, width and style of three lines drawn by a fulcrum graph: the trading cushion,
' the fulcrum zone and the fulcrum line. Initialize must run first: it stores the graph and
' picture, then ReadSettings copies the graph's numbered properties into the controls.
' SetGraphSettings writes the same property numbers back from the controls. WriteSettings compares
' the graph's settings bytes before and after that write and sets the changed flag. OK and Apply
' read that flag to decide whether the picture redraws. Set As Default writes the controls into a
' fresh graph and stores its settings as the picture's defaults.
Imports EldeLin

Friend Class frmFulcrumLineSet
	Inherits EldeLin.frmBase
	
	''' <summary>
	''' Graph being edited; ReadSettings reads it and WriteSettings writes to it.
	''' </summary>
	Private moGraph As IOTGraph
	''' <summary>
	''' Picture that owns the graph; told to redraw after a real change, and receives default
	''' settings.
	''' </summary>
	Private moPicture As IOTPicture
	''' <summary>
	''' True only when the last WriteSettings found the graph's settings bytes differ; Initialize
	''' resets it.
	''' </summary>
	Private mbSettingsChanged As Boolean
	
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
		Call cmbTradingCushionLineStyle.Items.Add("Solid")
		Call cmbTradingCushionLineStyle.Items.Add("Dash")
		Call cmbTradingCushionLineStyle.Items.Add("Dot")
		Call cmbTradingCushionLineStyle.Items.Add("Dash Dot")
		Call cmbTradingCushionLineStyle.Items.Add("Dash Dot Dot")
		' SelectedIndex is stored as the style value by SetGraphSettings, so the order of these
		' five entries fixes the list-to-value mapping; index 0 is only a placeholder until
		' ReadSettings runs.
		cmbTradingCushionLineStyle.SelectedIndex = 0
		
		Call cmbFulcrumCushionLineStyle.Items.Add("Solid")
		Call cmbFulcrumCushionLineStyle.Items.Add("Dash")
		Call cmbFulcrumCushionLineStyle.Items.Add("Dot")
		Call cmbFulcrumCushionLineStyle.Items.Add("Dash Dot")
		Call cmbFulcrumCushionLineStyle.Items.Add("Dash Dot Dot")
		cmbFulcrumCushionLineStyle.SelectedIndex = 0
		
		Call cmbFulcrumLineStyle.Items.Add("Solid")
		Call cmbFulcrumLineStyle.Items.Add("Dash")
		Call cmbFulcrumLineStyle.Items.Add("Dot")
		Call cmbFulcrumLineStyle.Items.Add("Dash Dot")
		Call cmbFulcrumLineStyle.Items.Add("Dash Dot Dot")
		cmbFulcrumLineStyle.SelectedIndex = 0
		
		'Set default colors to blue, these will be changed in initialize when the settings are read.
		txtTradingCushionLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 255)) 'Changed from &HFF0000
		txtFulcrumCushionLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 255)) 'Changed from &HFF0000
		txtFulcrumLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 255)) 'Changed from &HFF0000
		
		'Preset changed flag to False
		mbSettingsChanged = False
	End Sub
	
	''' <summary>
	''' Left empty; this form has nothing extra to set up here.
	''' </summary>
	Protected Overrides Sub InitializeNSComponents()
		
	End Sub
	
	''' <summary>
	''' Each caption goes through modLocalize.TL. The three Change buttons put the &amp; on
	''' different letters, so each button keeps its own access key.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		
		Me.fraTradingCushionLineProps.Text = modLocalize.TL("Trading Cushion Properties")
		Me.lblTradingCushionLineColor.Text = modLocalize.TL("Color:")
		Me.cmdChangeTradingCushionLineColor.Text = modLocalize.TL("&Change...")
		Me.lblTradingCushionLineWidth.Text = modLocalize.TL("Width:")
		Me.lblTradingCushionLineStyle.Text = modLocalize.TL("Style:")
		
		Me.fraFulcrumCushionLineProps.Text = modLocalize.TL("Fulcrum Zone Properties")
		Me.lblFulcrumCushionLineColor.Text = modLocalize.TL("Color:")
		Me.cmdChangeFulcrumCushionLineColor.Text = modLocalize.TL("C&hange...")
		Me.lblFulcrumCushionLineWidth.Text = modLocalize.TL("Width:")
		Me.lblFulcrumCushionLineStyle.Text = modLocalize.TL("Style:")
		
		Me.fraFulcrumLineProps.Text = modLocalize.TL("Fulcrum Line Properties")
		Me.lblFulcrumLineColor.Text = modLocalize.TL("Color:")
		Me.cmdChangeFulcrumLineColor.Text = modLocalize.TL("Ch&ange...")
		Me.lblFulcrumLineWidth.Text = modLocalize.TL("Width:")
		Me.lblFulcrumLineStyle.Text = modLocalize.TL("Style:")
		
		Me.cmdOK.Text = modLocalize.TL("&OK")
		Me.cmdCancel.Text = modLocalize.TL("Cance&l")
		Me.cmdApply.Text = modLocalize.TL("&Apply")
		Me.cmdSetAsDefault.Text = modLocalize.TL("&Set As &Default")
	End Sub
	
	''' <summary>
	''' Stays False after Cancel or after OK/Apply with no real edit.
	''' </summary>
	Public ReadOnly Property SettingsChanged() As Boolean
		Get
			SettingsChanged = mbSettingsChanged
		End Get
	End Property
	
	''' <summary>
	''' Must be called before the form is used, since ReadSettings and every button handler
	''' dereference moGraph and moPicture.
	''' </summary>
	Public Sub Initialize(ByRef oGraph As IOTGraph, ByRef oPicture As IOTPicture)
		'Grab reference to parent for later updating of properties.
		moGraph = oGraph
		moPicture = oPicture
		
		'Set control values
		Call ReadSettings()
		
		'Preset changed flag to False
		mbSettingsChanged = False
	End Sub
	
	Private Sub ReadSettings()
		' Masking with &HFFFFFF drops the high byte that SetGraphSettings sets, e.g. &HFF0000FF
		' becomes &H0000FF, which FromOle reads as pure red.
		txtTradingCushionLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(201)) And &HFFFFFF)
		' The stored style goes straight into SelectedIndex, so a value outside 0 to 4 makes the
		' ComboBox throw ArgumentOutOfRangeException.
		cmbTradingCushionLineStyle.SelectedIndex = moGraph.GetProperties(202)
		nudTradingCushionLineWidth.Value = CDec(moGraph.GetProperties(200))
		
		txtFulcrumCushionLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(204)) And &HFFFFFF)
		cmbFulcrumCushionLineStyle.SelectedIndex = moGraph.GetProperties(205)
		nudFulcrumCushionLineWidth.Value = CDec(moGraph.GetProperties(203))
		
		txtFulcrumLineColor.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(moGraph.GetProperties(207)) And &HFFFFFF)
		cmbFulcrumLineStyle.SelectedIndex = moGraph.GetProperties(208)
		nudFulcrumLineWidth.Value = CDec(moGraph.GetProperties(206))
		
	End Sub
	
	''' <summary>
	''' Always writes the controls to moGraph, then compares settings snapshots. Pressing Apply
	''' twice without edits therefore gives True the first time and False the second.
	''' </summary>
	Private Sub WriteSettings()
		Dim nOldSettings As Object
		Dim nNewSettings As Object
		Dim aOldSettings() As Byte
		Dim aNewSettings() As Byte
		Dim i As Integer
		
		nOldSettings = moGraph.GetSettings
		Call SetGraphSettings(moGraph)
		
		nNewSettings = moGraph.GetSettings
		mbSettingsChanged = False
		
		aOldSettings = CType(nOldSettings, Byte())
		aNewSettings = CType(nNewSettings, Byte())
		
		' A length difference counts as a change on its own. With equal lengths, the loop stops at
		' the first differing byte.
		If UBound(aNewSettings) = UBound(aOldSettings) Then
			For i = 0 To UBound(aOldSettings) Step 1
				If aNewSettings(i) <> aOldSettings(i) Then
					mbSettingsChanged = True
					Exit For
				End If
			Next 
		Else
			mbSettingsChanged = True
		End If
	End Sub
	
	
	''' <summary>
	''' Writes and closes. The redraw runs after Close returns, still using the stored graph and
	''' picture, and only when WriteSettings detected a change.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sTmp As String = String.Empty

        Try
			Call WriteSettings()
			
			Call Me.Close()

			If mbSettingsChanged Then
				Call moPicture.GraphChange(moGraph)
				Call moPicture.Refresh()
			End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTmp) = True
            ' Only exceptions the filter accepts are logged here; sTmp is added to the log text
            ' after the stack trace, and any other exception propagates.
            modOTError.LogError(ex, Err.Number, Err.Description, String.Format("{0}{1}{1}NATIVE EXCEPTION INFO/STACK:{1}{2}", ex.StackTrace, vbNewLine, sTmp), True)
        End Try
	End Sub

	
	''' <summary>
	''' Closes without writing. Anything already pushed by Apply stays on the graph.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sTmp As String = String.Empty

        Try
			Call Me.Close()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTmp) = True
            modOTError.LogError(ex, Err.Number, Err.Description, String.Format("{0}{1}{1}NATIVE EXCEPTION INFO/STACK:{1}{2}", ex.StackTrace, vbNewLine, sTmp), True)
        End Try
	End Sub
	
	''' <summary>
	''' Same write-and-redraw as OK, but the form stays open for further edits.
	''' </summary>
	Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        Dim sTmp As String = String.Empty

        Try
			Call WriteSettings()
			If mbSettingsChanged Then
				Call moPicture.GraphChange(moGraph)
				Call moPicture.Refresh()
			End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTmp) = True
            modOTError.LogError(ex, Err.Number, Err.Description, String.Format("{0}{1}{1}NATIVE EXCEPTION INFO/STACK:{1}{2}", ex.StackTrace, vbNewLine, sTmp), True)
        End Try
	End Sub
	
	''' <summary>
	''' A throwaway CDrawFulcrum receives the control values, so the edited graph is left unchanged
	''' and no redraw happens. Only its type and settings bytes reach the picture as defaults.
	''' </summary>
	Private Sub cmdSetAsDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetAsDefault.Click
        Dim sTmp As String = String.Empty

        Try
            Dim oGraph As IOTGraph

            oGraph = New CDrawFulcrum
            Call SetGraphSettings(oGraph)
            Call moPicture.SetDefaultSettings(oGraph.Type, oGraph.GetSettings())
            oGraph = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTmp) = True
            modOTError.LogError(ex, Err.Number, Err.Description, String.Format("{0}{1}{1}NATIVE EXCEPTION INFO/STACK:{1}{2}", ex.StackTrace, vbNewLine, sTmp), True)
        End Try
	End Sub

	
    ''' <summary>
    ''' Shared by all three Change buttons. The dialog starts on the swatch's current colour, and
    ''' only OK updates the swatch. The graph itself changes only on OK or Apply.
    ''' </summary>
    Private Sub cmdChangeColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeTradingCushionLineColor.Click, cmdChangeFulcrumCushionLineColor.Click, cmdChangeFulcrumLineColor.Click
        Dim sTmp As String = String.Empty

        Try
            Dim oSender As System.Windows.Forms.Button = CType(eventSender, System.Windows.Forms.Button)
            ' Select Case True runs the first branch whose test is True, i.e. the one matching the
            ' clicked button.
            Select Case True
                Case oSender Is Me.cmdChangeTradingCushionLineColor
                    Me.dlgColor.Color = Me.txtTradingCushionLineColor.BackColor

                Case oSender Is Me.cmdChangeFulcrumCushionLineColor
                    Me.dlgColor.Color = Me.txtFulcrumCushionLineColor.BackColor

                Case oSender Is Me.cmdChangeFulcrumLineColor
                    Me.dlgColor.Color = Me.txtFulcrumLineColor.BackColor

            End Select

            If Me.dlgColor.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Select Case True
                    Case oSender Is Me.cmdChangeTradingCushionLineColor
                        Me.txtTradingCushionLineColor.BackColor = Me.dlgColor.Color

                    Case oSender Is Me.cmdChangeFulcrumCushionLineColor
                        Me.txtFulcrumCushionLineColor.BackColor = Me.dlgColor.Color

                    Case oSender Is Me.cmdChangeFulcrumLineColor
                        Me.txtFulcrumLineColor.BackColor = Me.dlgColor.Color

                End Select
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTmp) = True
            modOTError.LogError(ex, Err.Number, Err.Description, String.Format("{0}{1}{1}NATIVE EXCEPTION INFO/STACK:{1}{2}", ex.StackTrace, vbNewLine, sTmp), True)
        End Try
    End Sub

	''' <summary>
	''' Uses the same property numbers as ReadSettings, so both must change together.
	''' Convert.ToInt16 rounds a fractional width to the nearest even integer, e.g. 2.5 becomes 2.
	''' </summary>
	Private Sub SetGraphSettings(ByVal oGraph As IOTGraph)
		Call oGraph.SetProperties(202, cmbTradingCushionLineStyle.SelectedIndex)
		Call oGraph.SetProperties(200, System.Convert.ToInt16(nudTradingCushionLineWidth.Value))
		' Setting the high byte is undone by the mask in ReadSettings. For example, blue gives
		' ToOle &HFF0000, which is stored as &HFFFF0000.
		Call oGraph.SetProperties(201, System.Drawing.ColorTranslator.ToOle(txtTradingCushionLineColor.BackColor) Or &HFF000000)
		
		Call oGraph.SetProperties(205, cmbFulcrumCushionLineStyle.SelectedIndex)
		Call oGraph.SetProperties(203, System.Convert.ToInt16(nudFulcrumCushionLineWidth.Value))
		Call oGraph.SetProperties(204, System.Drawing.ColorTranslator.ToOle(txtFulcrumCushionLineColor.BackColor) Or &HFF000000)
		
		Call oGraph.SetProperties(208, cmbFulcrumLineStyle.SelectedIndex)
		Call oGraph.SetProperties(206, System.Convert.ToInt16(nudFulcrumLineWidth.Value))
		Call oGraph.SetProperties(207, System.Drawing.ColorTranslator.ToOle(txtFulcrumLineColor.BackColor) Or &HFF000000)
	End Sub
End Class
