' Builds a family of small modal dialogs on one base form that lays out a message label, a bottom
' row of OK and Cancel buttons, and a vertical stack of check boxes or option buttons added
' through AddChoice. Each subclass adds its choices in its constructor, in the order they should
' appear, and then sizes the form to the last one. Callers fill the texts with Initialize or
' DisplayMessage, show the form modally, and read the results from its Friend fields or through
' GetValues.
Option Strict Off
Option Explicit On

' The small dialogs the data engine opens (admin message, install questions, message box with "don't ask again",
' proxy settings, save to library).

''' <summary>Base of these dialogs: a message label and OK (and Cancel) buttons at the bottom.</summary>
Public Class frmSimpleDialog
    Inherits Form

    Protected ReadOnly lblMessage As New Label
    Protected ReadOnly pnlButtons As New FlowLayoutPanel
    Friend ReadOnly cmdOK As New Button
    Friend ReadOnly cmdCancel As New Button

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(420, 240)
        lblMessage.SetBounds(12, 12, 396, 60)
        ' The panel lays its buttons out right to left, so Cancel, added first, sits at the right
        ' edge and OK sits to its left.
        pnlButtons.FlowDirection = FlowDirection.RightToLeft
        pnlButtons.Dock = DockStyle.Bottom
        pnlButtons.Height = 36
        cmdOK.Text = TL("OK")
        ' The DialogResult on each button closes the modal form and becomes the return value of
        ' ShowDialog without any click handler.
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.Text = TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        pnlButtons.Controls.Add(cmdCancel)
        pnlButtons.Controls.Add(cmdOK)
        Controls.Add(lblMessage)
        Controls.Add(pnlButtons)
        ' Enter clicks OK and Esc clicks Cancel.
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>Adds a check box or option button under the ones already there.</summary>
    Protected Function AddChoice(Of T As {ButtonBase, New})(ByVal sText As String) As T
        Dim oChoice As New T
        ' The stack starts 4 pixels under the label; with the default label (top 12, height 60)
        ' the first choice goes at 76.
        Dim nTop As Integer = lblMessage.Bottom + 4
        ' Only direct children are scanned, and OK and Cancel belong to pnlButtons, so only
        ' earlier choices push the next one down: a choice at 76 ends at 98 and the next goes at
        ' 100.
        For Each oControl As Control In Controls
            If TypeOf oControl Is ButtonBase AndAlso oControl.Parent Is Me Then nTop = Math.Max(nTop, oControl.Bottom + 2)
        Next
        oChoice.Text = sText
        oChoice.SetBounds(16, nTop, 390, 22)
        Controls.Add(oChoice)
        Return oChoice
    End Function
End Class

''' <summary>The administrator's message the gateway sends at login.</summary>
Public Class frmAdminMessage
    Inherits frmSimpleDialog

    Public Sub New()
        ' Only OK remains, so the message is acknowledged rather than answered.
        cmdCancel.Visible = False
    End Sub

    Public Sub DisplayMessage(ByVal sTitle As String, ByVal sText As String)
        Text = sTitle
        lblMessage.Text = sText
        ' The label is enlarged to 150 pixels to make room for a longer message; choices are not
        ' used here, so nothing is placed under it.
        lblMessage.Height = 150
        ShowDialog()
    End Sub
End Class

''' <summary>A message box with a "Don't ask again" box.</summary>
Public Class frmNSMessageBox
    Inherits frmSimpleDialog

    Friend ReadOnly chkDontAskAgain As CheckBox

    Public Sub New()
        chkDontAskAgain = AddChoice(Of CheckBox)(TL("Don't ask again"))
    End Sub

    ''' <summary>
    ''' bDontAskAgain is read in to preset the box and written back with the user's final choice,
    ''' whatever button closed the form.
    ''' </summary>
    Public Overloads Shared Function Show(ByVal sText As String, ByVal nButtons As MessageBoxButtons, ByVal nIcon As MessageBoxIcon, _
                                          ByVal sTitle As String, ByRef bDontAskAgain As Boolean) As DialogResult
        Using oForm As New frmNSMessageBox
            oForm.Text = sTitle
            oForm.lblMessage.Text = sText
            ' Both Yes/No variants get only two buttons, Yes and No, so YesNoCancel returns Yes or
            ' No. OKCancel and the other button sets keep OK and Cancel.
            If nButtons = MessageBoxButtons.YesNo OrElse nButtons = MessageBoxButtons.YesNoCancel Then
                oForm.cmdOK.Text = TL("Yes")
                oForm.cmdOK.DialogResult = DialogResult.Yes
                oForm.cmdCancel.Text = TL("No")
                oForm.cmdCancel.DialogResult = DialogResult.No
            ElseIf nButtons = MessageBoxButtons.OK Then
                oForm.cmdCancel.Visible = False
            End If
            oForm.chkDontAskAgain.Checked = bDontAskAgain
            Dim nResult As DialogResult = oForm.ShowDialog()
            ' The box is read inside the Using block, before the form is disposed.
            bDontAskAgain = oForm.chkDontAskAgain.Checked
            Return nResult
        End Using
    End Function
End Class

''' <summary>Asks whether (and what) to download and install of the OmniData history.</summary>
Public Class frmDownloadInstallData
    Inherits frmSimpleDialog

    Friend ReadOnly optYesEverything As RadioButton
    Friend ReadOnly optYesSelected As RadioButton
    Friend ReadOnly optNo As RadioButton
    Friend ReadOnly chkStocksIndexesFull As CheckBox
    Friend ReadOnly chkOptionsFull As CheckBox
    Friend ReadOnly chkDontAskAgain As CheckBox

    Public Sub New()
        Text = TL("OmniData not Installed")
        ' Option buttons placed directly on the form form a single group, so checking one unchecks
        ' the others; the first is checked by default.
        optYesEverything = AddChoice(Of RadioButton)(TL("Yes, download and install everything"))
        optYesSelected = AddChoice(Of RadioButton)(TL("Yes, download and install what is checked"))
        optNo = AddChoice(Of RadioButton)(TL("No"))
        ' These two boxes get their texts, which include sizes, in Initialize.
        chkStocksIndexesFull = AddChoice(Of CheckBox)("")
        chkOptionsFull = AddChoice(Of CheckBox)("")
        chkDontAskAgain = AddChoice(Of CheckBox)(TL("Don't ask again"))
        optYesEverything.Checked = True
        ' Six choices are stacked from 76 in steps of 24, so the last one ends at 218 and the form
        ' becomes 266 pixels high, leaving room for the button panel.
        ClientSize = New Size(420, chkDontAskAgain.Bottom + 48)
    End Sub

    Public Sub Initialize(ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean, ByVal nStocks As Long, ByVal nStocksFull As Long, ByVal nOptionsFull As Long)
        lblMessage.Text = TL(CStr(IIf(bOutdated, "The OmniData history is outdated.", "The OmniData history is not installed."))) & " " & TL("Would you like to download and install it now?")
        ' The format #,##0 groups thousands, so 1234567 is shown as 1,234,567 (with the current
        ' culture's separator).
        chkStocksIndexesFull.Text = TL("Stocks and indexes, full history") & String.Format(" ({0:#,##0} / {1:#,##0} bytes)", nStocks, nStocksFull)
        chkOptionsFull.Text = TL("Options modeling data") & String.Format(" ({0:#,##0} bytes)", nOptionsFull)
    End Sub
End Class

''' <summary>As frmDownloadInstallData, with mutual funds and the choice of downloading only the focus list's data.</summary>
Public Class frmDownloadInstallDataV2
    Inherits frmSimpleDialog

    Friend ReadOnly optYesFull As RadioButton
    Friend ReadOnly optYesSelected As RadioButton
    Friend ReadOnly optDownloadDataFL As RadioButton
    Friend ReadOnly optNo As RadioButton
    Friend ReadOnly chkStocksIndexesFull As CheckBox
    Friend ReadOnly chkMutualFundsFull As CheckBox
    Friend ReadOnly chkOptionsFull As CheckBox
    Friend ReadOnly chkDontAskAgain As CheckBox

    Public Sub New()
        Text = TL("OmniData not Installed")
        optYesFull = AddChoice(Of RadioButton)(TL("Yes, download and install the full history"))
        optYesSelected = AddChoice(Of RadioButton)(TL("Yes, download and install what is checked"))
        optDownloadDataFL = AddChoice(Of RadioButton)(TL("Download the data of the focus list's symbols only"))
        optNo = AddChoice(Of RadioButton)(TL("No"))
        chkStocksIndexesFull = AddChoice(Of CheckBox)("")
        chkMutualFundsFull = AddChoice(Of CheckBox)("")
        chkOptionsFull = AddChoice(Of CheckBox)("")
        chkDontAskAgain = AddChoice(Of CheckBox)(TL("Don't ask again"))
        optYesFull.Checked = True
        ' Eight choices are stacked from 76 in steps of 24, so the last one ends at 266 and the
        ' form becomes 314 pixels high.
        ClientSize = New Size(420, chkDontAskAgain.Bottom + 48)
    End Sub

    Public Sub Initialize(ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean, ByVal nStocks As Long, ByVal nMutualFunds As Long, _
                          ByVal nMutualFundsFull As Long, ByVal nStocksFull As Long, ByVal nOptionsFull As Long)
        lblMessage.Text = TL(CStr(IIf(bOutdated, "The OmniData history is outdated.", "The OmniData history is not installed."))) & " " & TL("Would you like to download and install it now?")
        ' Each of the first two boxes shows two sizes, the first from nStocks or nMutualFunds and
        ' the second from the matching full figure.
        chkStocksIndexesFull.Text = TL("Stocks and indexes") & String.Format(" ({0:#,##0} / {1:#,##0} bytes)", nStocks, nStocksFull)
        chkMutualFundsFull.Text = TL("Mutual funds") & String.Format(" ({0:#,##0} / {1:#,##0} bytes)", nMutualFunds, nMutualFundsFull)
        chkOptionsFull.Text = TL("Options modeling data") & String.Format(" ({0:#,##0} bytes)", nOptionsFull)
    End Sub
End Class

''' <summary>The proxy settings of the data downloads.</summary>
Friend Class frmProxySettings
    Inherits frmSimpleDialog

    Private ReadOnly chkEnabled As CheckBox
    Private ReadOnly txtHost As New TextBox
    Private ReadOnly txtPort As New TextBox
    Private ReadOnly cmbType As New ComboBox
    Private ReadOnly txtLogin As New TextBox
    Private ReadOnly txtPassword As New TextBox

    Public Sub New()
        Text = TL("Proxy Settings")
        ' With a zero-height label, the first choice goes at 16 rather than 76.
        lblMessage.Height = 0
        chkEnabled = AddChoice(Of CheckBox)(TL("Use a proxy"))
        Dim nTop As Integer = chkEnabled.Bottom + 6
        ' Each label and field pair takes one 28-pixel row, with the label at x 16 and the field
        ' at x 120.
        For Each oPair As KeyValuePair(Of String, Control) In New KeyValuePair(Of String, Control)() { _
                New KeyValuePair(Of String, Control)(TL("Host"), txtHost), New KeyValuePair(Of String, Control)(TL("Port"), txtPort), _
                New KeyValuePair(Of String, Control)(TL("Type"), cmbType), New KeyValuePair(Of String, Control)(TL("Login"), txtLogin), _
                New KeyValuePair(Of String, Control)(TL("Password"), txtPassword)}
            Dim oLabel As New Label With {.Text = oPair.Key}
            ' The label is lowered 3 pixels so that its text lines up with the text inside the
            ' field.
            oLabel.SetBounds(16, nTop + 3, 100, 20)
            oPair.Value.SetBounds(120, nTop, 280, 22)
            Controls.Add(oLabel)
            Controls.Add(oPair.Value)
            ' With chkEnabled ending at 38, the rows start at 44; after the five rows nTop is 184
            ' and the form becomes 228 pixels high.
            nTop += 28
        Next
        txtPassword.UseSystemPasswordChar = True
        cmbType.DropDownStyle = ComboBoxStyle.DropDownList
        ' The list holds the enum's member names, so Initialize can select an item by name and
        ' GetValues can parse the name back.
        cmbType.Items.AddRange([Enum].GetNames(GetType(CProxySettings.enuProxyType)))
        ClientSize = New Size(420, nTop + 44)
    End Sub

    Public Sub Initialize(ByVal bEnabled As Boolean, ByVal sHost As String, ByVal nPort As Integer, ByVal nType As CProxySettings.enuProxyType, _
                          ByVal sLogin As String, ByVal sPassword As String)
        chkEnabled.Checked = bEnabled
        txtHost.Text = sHost
        ' The port is shown as text and parsed back in GetValues.
        txtPort.Text = nPort.ToString()
        cmbType.SelectedItem = nType.ToString()
        txtLogin.Text = sLogin
        txtPassword.Text = sPassword
    End Sub

    Public Sub GetValues(ByRef bEnabled As Boolean, ByRef sHost As String, ByRef nPort As Integer, ByRef nType As CProxySettings.enuProxyType, _
                         ByRef sLogin As String, ByRef sPassword As String)
        bEnabled = chkEnabled.Checked
        sHost = txtHost.Text.Trim()
        ' A port that is empty or not a whole number comes back as 0.
        If Not Integer.TryParse(txtPort.Text, nPort) Then nPort = 0
        ' If nothing is selected, nType keeps the value the caller passed in.
        If cmbType.SelectedItem IsNot Nothing Then nType = CType([Enum].Parse(GetType(CProxySettings.enuProxyType), CStr(cmbType.SelectedItem)), CProxySettings.enuProxyType)
        ' Only the host is trimmed; the login and password are returned exactly as typed.
        sLogin = txtLogin.Text
        sPassword = txtPassword.Text
    End Sub
End Class

''' <summary>The "save to library" dialog the rule editors create; the saving itself goes through OSVBA's Save As dialog.</summary>
Public Class frmSaveToLibrary
    Inherits frmSimpleDialog
End Class
