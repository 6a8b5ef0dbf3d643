' Dialog that lets the user pick a country and then one of its exchanges, reading both lists from
' the shared goTradePeriodMgr. Load fills the countries and preselects the default country.
' Setting that index raises the selection handler, which fills the exchanges. Country and Exchange
' only query the combo boxes, so they can be read after the dialog closes. They give an empty
' string when nothing is selected.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Pick a country and one of its exchanges (CTradePeriodMgr.DoExchangeSelect reads Country and
''' Exchange after OK). The lists come from the exchange manager the host set.
''' </summary>
Friend Class frmExchangeSelect
    Inherits Form

    Friend WithEvents cboCountry As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 90, .Top = 12, .Width = 200}
    Friend WithEvents cboExchange As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 90, .Top = 42, .Width = 200}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Left = 134, .Top = 80, .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Left = 215, .Top = 80, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Select Exchange"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(305, 115)
        Controls.AddRange(New Control() {New Label With {.Text = "Country:", .Left = 10, .Top = 15, .Width = 75}, cboCountry,
                                         New Label With {.Text = "Exchange:", .Left = 10, .Top = 45, .Width = 75}, cboExchange, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public ReadOnly Property Country() As String
        Get
            ' An empty string stands for no selection, so callers get a string in every case.
            Return CStr(IIf(cboCountry.SelectedItem Is Nothing, "", cboCountry.SelectedItem))
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Return CStr(IIf(cboExchange.SelectedItem Is Nothing, "", cboExchange.SelectedItem))
        End Get
    End Property

    Private Sub frmExchangeSelect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim sNativeInfo As String = String.Empty
        Try
            For Each sCountry As Object In goTradePeriodMgr.CountriesList.Values
                cboCountry.Items.Add(sCountry)
            Next
            ' If DefaultCountry is not listed, the index stays -1, no selection event fires, and
            ' the exchange list stays empty.
            cboCountry.SelectedIndex = cboCountry.FindStringExact(goTradePeriodMgr.DefaultCountry)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cboCountry_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCountry.SelectedIndexChanged
        Dim sNativeInfo As String = String.Empty
        Try
            cboExchange.Items.Clear()
            ' The exchanges are looked up for the country read back through the Country property,
            ' which is the item just selected.
            For Each sExchange As String In CType(goTradePeriodMgr, CTradePeriodMgr).ExchangesForCountry(Country)
                cboExchange.Items.Add(sExchange)
            Next
            ' The default exchange is preferred. Otherwise the first exchange of the country is
            ' chosen, and an empty list leaves Exchange returning an empty string.
            cboExchange.SelectedIndex = cboExchange.FindStringExact(goTradePeriodMgr.DefaultExchange)
            If cboExchange.SelectedIndex < 0 AndAlso cboExchange.Items.Count > 0 Then cboExchange.SelectedIndex = 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub
End Class
