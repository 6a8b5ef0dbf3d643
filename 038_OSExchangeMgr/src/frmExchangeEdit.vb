' Settings dialog that edits a CTradePeriodMgr's default country and exchange, its symbols
' database country and its exchange time zone flag. Initialize must be called before the form
' loads, because Load reads every list and current value from the stored manager. Load fills both
' country lists from the same CountriesList. Choosing a country in cboCountry rebuilds the
' exchange list through the selection handler. OK writes the selections straight back to the
' manager, and Cancel writes nothing.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Exchange settings (CTradePeriodMgr.DoExchangeSettings): the default country and exchange, the
''' symbols database country (only when the caller allows it) and whether bars use the exchange's
''' time zone. OK writes them back to the manager.
''' </summary>
Friend Class frmExchangeEdit
    Inherits Form

    ''' <summary>
    ''' The same manager supplies the lists on load and receives the values on OK.
    ''' </summary>
    Private moTPMgr As CTradePeriodMgr
    ''' <summary>
    ''' When False, the symbols database list is shown disabled and OK leaves the manager's
    ''' SymbolsDBCountry as it was.
    ''' </summary>
    Private mbEditSymbolsDBCountry As Boolean

    Friend WithEvents cboCountry As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 150, .Top = 12, .Width = 200}
    Friend WithEvents cboExchange As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 150, .Top = 42, .Width = 200}
    Friend WithEvents cboSymbolsDBCountry As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 150, .Top = 72, .Width = 200}
    Friend WithEvents chkExchangeTimeZone As New CheckBox With {.Text = "Use the exchange's time zone", .Left = 10, .Top = 102, .Width = 300}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Left = 194, .Top = 135, .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Left = 275, .Top = 135, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Exchange Settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(365, 170)
        Controls.AddRange(New Control() {New Label With {.Text = "Default country:", .Left = 10, .Top = 15, .Width = 135}, cboCountry,
                                         New Label With {.Text = "Default exchange:", .Left = 10, .Top = 45, .Width = 135}, cboExchange,
                                         New Label With {.Text = "Symbols DB country:", .Left = 10, .Top = 75, .Width = 135}, cboSymbolsDBCountry,
                                         chkExchangeTimeZone, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Sub Initialize(ByVal oTPMgr As CTradePeriodMgr, ByVal bEditSymbolsDBCountry As Boolean)
        moTPMgr = oTPMgr
        mbEditSymbolsDBCountry = bEditSymbolsDBCountry
    End Sub

    Private Sub frmExchangeEdit_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim sNativeInfo As String = String.Empty
        Try
            ' The entries are taken from the dictionary's Values, so the FindStringExact lookups
            ' below match against those values, not the keys.
            For Each sCountry As Object In moTPMgr.CountriesList.Values
                cboCountry.Items.Add(sCountry)
                cboSymbolsDBCountry.Items.Add(sCountry)
            Next
            ' Selecting an item here raises cboCountry_SelectedIndexChanged, which fills the
            ' exchange list. If DefaultCountry is not in the list, FindStringExact gives -1,
            ' nothing is selected, and the exchange list stays empty.
            cboCountry.SelectedIndex = cboCountry.FindStringExact(moTPMgr.DefaultCountry)
            cboSymbolsDBCountry.SelectedIndex = cboSymbolsDBCountry.FindStringExact(moTPMgr.SymbolsDBCountry)
            ' When disabled, the list still shows the current value but cannot be changed.
            cboSymbolsDBCountry.Enabled = mbEditSymbolsDBCountry
            ' The checkbox starts from the manager's current flag, and OK writes it back whether
            ' or not it was changed.
            chkExchangeTimeZone.Checked = moTPMgr.UseExchangeTimeZone
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cboCountry_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCountry.SelectedIndexChanged
        Dim sNativeInfo As String = String.Empty
        Try
            ' The list is rebuilt on each country change so exchanges of the previous country do
            ' not remain.
            cboExchange.Items.Clear()
            For Each sExchange As String In moTPMgr.ExchangesForCountry(CStr(cboCountry.SelectedItem))
                cboExchange.Items.Add(sExchange)
            Next
            ' The manager's default exchange is preferred. If the new country does not have it,
            ' the first exchange is taken, and an empty list leaves no selection.
            cboExchange.SelectedIndex = cboExchange.FindStringExact(moTPMgr.DefaultExchange)
            If cboExchange.SelectedIndex < 0 AndAlso cboExchange.Items.Count > 0 Then cboExchange.SelectedIndex = 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Country and exchange are written only as a pair, so this dialog never stores a
            ' country without an exchange chosen from its list.
            If cboCountry.SelectedItem IsNot Nothing AndAlso cboExchange.SelectedItem IsNot Nothing Then
                moTPMgr.DefaultCountry = CStr(cboCountry.SelectedItem)
                moTPMgr.DefaultExchange = CStr(cboExchange.SelectedItem)
            End If
            ' The symbols database country is written only when editing was allowed and an item is
            ' selected.
            If mbEditSymbolsDBCountry AndAlso cboSymbolsDBCountry.SelectedItem IsNot Nothing Then moTPMgr.SymbolsDBCountry = CStr(cboSymbolsDBCountry.SelectedItem)
            moTPMgr.UseExchangeTimeZone = chkExchangeTimeZone.Checked
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub
End Class
