' Dialog that collects one holiday date and, optionally, a partial-day trading window, and passes
' it to the calling holiday editor. Initialize must run before OK is clicked, since it stores the
' caller, country and exchange that OK uses, and it seeds the time pickers from the session times.
' The checkbox only enables or disables the time pickers. OK reads their values only when it is
' checked. Exceptions in OK that FilterNativeException accepts are logged together with the native
' details it collects.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Add a holiday to the exchange picked in frmExchangeHolidayEdit: a whole day, or a partial day
''' that trades only between the given times (exchange time). OK hands it to the caller's
''' SaveHoliday, which stores it in GMT.
''' </summary>
Friend Class frmAddHoliday
    Inherits Form

    Private moCaller As frmExchangeHolidayEdit
    Private msCountry As String
    Private msExchange As String

    Friend WithEvents dtpDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Left = 110, .Top = 12, .Width = 120}
    Friend WithEvents chkPartial As New CheckBox With {.Text = "Partial day, trading from", .Left = 10, .Top = 45, .Width = 180}
    Friend WithEvents dtpStart As New DateTimePicker With {.Format = DateTimePickerFormat.Time, .ShowUpDown = True, .Left = 30, .Top = 72, .Width = 100, .Enabled = False}
    Friend WithEvents dtpEnd As New DateTimePicker With {.Format = DateTimePickerFormat.Time, .ShowUpDown = True, .Left = 160, .Top = 72, .Width = 100, .Enabled = False}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Left = 104, .Top = 110, .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Left = 185, .Top = 110, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Add Holiday"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(275, 145)
        Controls.AddRange(New Control() {New Label With {.Text = "Holiday date:", .Left = 10, .Top = 15, .Width = 95}, dtpDate, chkPartial, dtpStart,
                                         New Label With {.Text = "to", .Left = 135, .Top = 75, .Width = 20}, dtpEnd, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>dStartTime/dEndTime: the exchange's session times (local), offered for a partial day.</summary>
    Public Sub Initialize(ByVal oCaller As frmExchangeHolidayEdit, ByVal sCountry As String, ByVal sExchange As String, ByVal dStartTime As Date, ByVal dEndTime As Date)
        moCaller = oCaller
        msCountry = sCountry
        msExchange = sExchange
        dtpDate.Value = Today
        ' Only the time of day of the session times is kept, put on today's date so the pickers
        ' can show it. OK later moves these times onto the chosen holiday date.
        dtpStart.Value = Today.Add(dStartTime.TimeOfDay)
        dtpEnd.Value = Today.Add(dEndTime.TimeOfDay)
    End Sub

    Private Sub chkPartial_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPartial.CheckedChanged
        dtpStart.Enabled = chkPartial.Checked
        dtpEnd.Enabled = chkPartial.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' The time part of the date picker is dropped, so the times below are added to
            ' midnight of the chosen day, e.g. the 5th plus 09:30 gives the 5th at 09:30.
            Dim dDay As Date = dtpDate.Value.Date
            If chkPartial.Checked Then
                ' The last argument tells SaveHoliday whether this is a partial day.
                moCaller.SaveHoliday(msCountry, msExchange, dDay.Add(dtpStart.Value.TimeOfDay), dDay.Add(dtpEnd.Value.TimeOfDay), True)
            Else
                ' A whole day runs 00:00 to 23:59, as frmExchangeHolidayEdit lists it.
                moCaller.SaveHoliday(msCountry, msExchange, dDay, dDay.AddMinutes(23 * 60 + 59), False)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The exception filter runs before this block, so sNativeInfo already holds the native
            ' details when they are logged.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub
End Class
