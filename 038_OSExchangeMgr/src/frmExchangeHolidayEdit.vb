' A dialog for viewing, adding and removing the rows of the Holidays table in gdbExchanges for one
' country and exchange. Choosing a country fills the exchange list. Choosing an exchange fills the
' holiday list and enables Add. Holiday times are stored in GMT and are converted to and from the
' exchange's time zone both when shown and when saved. Initialize must run before the form loads,
' because Load reads moTPMgr. RemoveHoliday finds the selected row by rebuilding display titles,
' so its formatting must stay identical to DisplayHolidays.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Friend Class frmExchangeHolidayEdit
	Inherits System.Windows.Forms.Form
	
	Const ALL_EXCHANGES As String = "(All Exchanges)"
	''' <summary>
	''' 1439 minutes, the span from 00:00 to 23:59; a holiday whose local span is exactly this is
	''' shown as a whole day.
	''' </summary>
	Const TRADE_DAY_MINUTES As Short = 23 * 60 + 59
	
	
	''' <summary>
	''' Current country selection, set by lstCountries_SelectedIndexChanged and used by every query
	''' below.
	''' </summary>
	Private msCountry As String
	''' <summary>
	''' Current exchange text, which may be ALL_EXCHANGES; queries turn that into the "*" key stored
	''' in the Holidays and ExchangeInfo tables.
	''' </summary>
	Private msExchange As String
	''' <summary>
	''' Set once a holiday is written or deleted; it only controls the restart notice shown on
	''' close.
	''' </summary>
	Private mbChanges As Boolean
	''' <summary>
	''' Supplies the default country and exchange.
	''' </summary>
	Private moTPMgr As CTradePeriodMgr
	
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Must be called before the form is shown, or Load fails on the Nothing manager.
	''' </summary>
	Public Sub Initialize(ByVal oTPMgr As CTradePeriodMgr)
		moTPMgr = oTPMgr
	End Sub
	
	Public Sub frmExchangeHolidayEdit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lCtr As Integer
			Dim sSQL As String
			
			' Both buttons stay off until a selection exists; the list handlers turn them on.
			cmdRemove.enabled = False
			cmdAdd.enabled = False
			
			sSQL = "Select Distinct Country From ExchangeInfo"
			
			LoadList(lstCountries, sSQL, "Country")
			
			If lstCountries.items.count > 0 Then
				For lCtr = 0 To lstCountries.items.count - 1
					' The match is case-insensitive, and the first match wins. Setting
					' selectedIndex raises SelectedIndexChanged, which cascades through
					' DisplayExchanges and DisplayHolidays.
					If StrComp(lstCountries.items.item(lCtr), moTPMgr.DefaultCountry, vbTextCompare) = 0 Then
						lstCountries.selectedIndex = lCtr
						Exit For
					End If
				Next 
			End If
			
			' Falls back to the first country when the default country is not in the list.
			If lstCountries.selectedIndex < 0 Then lstCountries.selectedIndex = 0
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	
	
	
	Private Sub frmExchangeHolidayEdit_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		Dim sNativeInfo As String = String.Empty
		Try
			If mbChanges Then
				MsgBox("Changes in the holidays will become effective after restarting!", MsgBoxStyle.Information, "Exchange Manager")
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		Dim sNativeInfo As String = String.Empty
		Dim dStartTime As Date
		Dim dEndTime As Date
		Try
			Dim oFrm As frmAddHoliday
			
			oFrm = New frmAddHoliday
			
			' Gives the add dialog the session start and end as local times of day. With "(All
			' Exchanges)", the manager's default country and exchange are used instead.
			GetExchangeSessionTimeInfo(msCountry, msExchange, dStartTime, dEndTime)
			
			oFrm.Initialize(Me, msCountry, msExchange, dStartTime, dEndTime)
			oFrm.ShowDialog(Me)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Dim sNativeInfo As String = String.Empty
		Try
			Close()
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
		Dim sNativeInfo As String = String.Empty
		Try
			' The list is rebuilt only when a row was actually deleted, so a failed match leaves
			' the display and mbChanges untouched.
			If RemoveHoliday Then
				DisplayHolidays(msCountry, msExchange)
				mbChanges = True
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	Private Sub lstCountries_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstCountries.SelectedIndexChanged
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lCtr As Integer
			
			For lCtr = 0 To lstCountries.Items.Count - 1
				' The loop only tests whether any item is selected; the value is then read from
				' SelectedIndex. With no selection, nothing changes.
				If lstCountries.GetSelected(lCtr) Then
					msCountry = DirectCast(lstCountries.Items.Item(lstCountries.SelectedIndex), String)
					DisplayExchanges(msCountry)
					Exit For
				End If
			Next 
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	Private Sub lstExchanges_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstExchanges.SelectedIndexChanged
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lCtr As Integer
			
			For lCtr = 0 To lstExchanges.Items.Count - 1
				If lstExchanges.GetSelected(lCtr) Then
					msExchange = DirectCast(lstExchanges.Items.Item(lstExchanges.SelectedIndex), String)
					DisplayHolidays(msCountry, msExchange)
					' Add becomes available only after an exchange, or the all-exchanges entry, is
					' chosen.
					cmdAdd.enabled = True
					Exit For
				End If
			Next 
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	Private Sub lstHolidays_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstHolidays.SelectedIndexChanged
		Dim sNativeInfo As String = String.Empty
		Try
			cmdRemove.enabled = True
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub
	
	''' <summary>
	''' Appends one entry per row of sField and never clears the list, so callers must clear it
	''' first. Null fields become empty strings.
	''' </summary>
	Private Sub LoadList(ByVal oList As System.Windows.Forms.ListBox, ByVal sQuery As String, ByVal sField As String)
		
		Dim oDR As Common.DbDataReader
		Dim lField As Integer
		
		oDR = gdbExchanges.GetDataReaderEx(sQuery)
		lField = oDR.GetOrdinal(sField)
		
		While oDR.Read()
			oList.Items.Add(modDBUtils.StringScreenForNull(oDR, lField, ""))
		End While 
		
		oDR.Close()
		
	End Sub
	
	Private Sub DisplayExchanges(ByVal sCountry As String)
		Dim sSQL As String
		
		lstExchanges.Items.Clear()
		' The all-exchanges entry is always added first, so the list is never empty and index 0
		' selects it. That selection in turn fires lstExchanges_SelectedIndexChanged.
		lstExchanges.Items.Add(ALL_EXCHANGES)
		
		sSQL = "Select Distinct [Name] From Exchanges Where [Country] = '" & SQLFixup(sCountry) & "' Order By [Name] Asc"
		
		LoadList(lstExchanges, sSQL, "Name")
		
		If lstExchanges.Items.Count > 0 Then
			lstExchanges.SelectedIndex = 0
		End If
	End Sub
	
	''' <summary>
	''' Fills lstHolidays with one display title per stored row, in start-time order.
	''' </summary>
	Private Sub DisplayHolidays(ByVal sCountry As String, ByVal sExchange As String)
		
		Dim oDR As Common.DbDataReader
		Dim sSQL As String
		Dim sTitle As String
		Dim dStartTime As Date
		Dim dEndTime As Date
		Dim eTZ As enuNSTimeZone
		
		lstHolidays.items.clear()
		
		If sExchange = ALL_EXCHANGES Then
			sExchange = "*"
		End If
		
		' The zone comes from the msCountry and msExchange fields, not from the parameters.
		eTZ = Me.GetExchangeTimeZone(msCountry, msExchange)
		
		sSQL = "SELECT [Start Time], [End Time] FROM Holidays " & "WHERE [Country] = '" & SQLFixup(sCountry) & "' AND [Exchange] = '" & SQLFixup(sExchange) & "' ORDER BY [Start Time] ASC"
		oDR = gdbExchanges.GetDataReaderEx(sSQL)
		
		While oDR.Read
			' A null start or end time becomes 1/1/2970 before zone conversion.
			dStartTime = modDBUtils.DateScreenForNull(oDR, "Start Time", #1/1/2970#)
			dStartTime = goTZManager.ConvertDate(dStartTime, enuNSTimeZone.enuTZGMT, eTZ, False)
			dEndTime = modDBUtils.DateScreenForNull(oDR, "End Time", #1/1/2970#)
			dEndTime = goTZManager.ConvertDate(dEndTime, enuNSTimeZone.enuTZGMT, eTZ, False)
			
			' Example: 00:00 to 23:59 local gives a DateDiff of 1439, so the title is just the
			' short date. CStr of a Date whose time is midnight yields only the date, so when no
			' AM or PM appears, "12:00 AM" is inserted into the text.
			If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, dStartTime, dEndTime) = TRADE_DAY_MINUTES Then
				sTitle = FormatDateTime(dStartTime, DateFormat.ShortDate)
			ElseIf InStr(1, dStartTime, "AM", vbTextCompare) = 0 And InStr(1, dStartTime, "PM", vbTextCompare) = 0 Then 
				sTitle = CStr(dStartTime) & " 12:00 AM - " & CStr(dEndTime)
			Else
				sTitle = CStr(dStartTime) & " - " & CStr(dEndTime)
			End If
			
			lstHolidays.Items.Add(sTitle)
		End While 
		
		oDR.Close()
		
		' Preselecting the first row keeps Remove pointed at a real entry.
		If lstHolidays.Items.Count > 0 Then
			lstHolidays.SelectedIndex = 0
			cmdRemove.enabled = True
		Else
			cmdRemove.enabled = False
		End If
		
	End Sub
	
	Public Sub SaveHoliday(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bPartial As Boolean)
		
		Dim dOrigStartDate As Date
		Dim dOrigEndDate As Date
		Dim bSavePartial As Boolean
		Dim bPartialExists As Boolean
		Dim eTZ As enuNSTimeZone
		
		' The test uses msExchange, while the sExchange parameter is replaced only in this case.
		If msExchange = ALL_EXCHANGES Then
			sExchange = "*"
		End If
		
		eTZ = GetExchangeTimeZone(msCountry, msExchange)
		
		' A partial holiday is stored as the parts of that day outside the given range. For
		' example, 09:30 to 16:00 local saves 00:00–09:29 and 16:00–23:59, each converted to GMT.
		If bPartial Then
			' The string round-trip drops the time, which leaves midnight of the start day.
			dOrigStartDate = CDate(FormatDateTime(dStartDate, DateFormat.ShortDate))
			' 0.99930555… days is 1439 minutes, so this is 23:59 of the same day.
			dOrigEndDate = Date.FromOADate(dOrigStartDate.ToOADate + 0.9993055555555556)
			' 1/1440 of a day is one minute, so the first block ends just before the given start.
			dStartDate = Date.FromOADate(dStartDate.ToOADate - 0.0006944444444444445)
			
			dOrigStartDate = goTZManager.ConvertDate(dOrigStartDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			dStartDate = goTZManager.ConvertDate(dStartDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			
			' The leading block is skipped when the given start is at midnight, because it would
			' then be empty.
			If dStartDate > dOrigStartDate Then
				If NewHoliday(sCountry, sExchange, dOrigStartDate, dStartDate) Then
					SaveHolidayToDB(sCountry, sExchange, dOrigStartDate, dStartDate)
					bSavePartial = True
				Else
					bPartialExists = True
				End If
			End If
			
			dOrigEndDate = goTZManager.ConvertDate(dOrigEndDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			dEndDate = goTZManager.ConvertDate(dEndDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			
			' The trailing block is skipped when the given end is already at or after 23:59.
			If dOrigEndDate > dEndDate Then
				If NewHoliday(sCountry, sExchange, dEndDate, dOrigEndDate) Then
					SaveHolidayToDB(sCountry, sExchange, dEndDate, dOrigEndDate)
					bSavePartial = True
				Else
					bPartialExists = True
				End If
			End If
			
			' Writing either block marks changes; a duplicate block only adds the message below.
			mbChanges = mbChanges Or bSavePartial
			
			If bPartialExists Then
				MsgBox("Could not save partial Holiday because it already exists.", MsgBoxStyle.Information, "Existing Holiday")
			End If
			
			If bSavePartial Then
				DisplayHolidays(sCountry, sExchange)
			End If
		Else
			' A full holiday is saved with its exact range, converted to GMT; a duplicate is
			' rejected rather than inserted.
			dStartDate = goTZManager.ConvertDate(dStartDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			dEndDate = goTZManager.ConvertDate(dEndDate, eTZ, enuNSTimeZone.enuTZGMT, False)
			
			If NewHoliday(sCountry, sExchange, dStartDate, dEndDate) Then
				SaveHolidayToDB(sCountry, sExchange, dStartDate, dEndDate)
				DisplayHolidays(sCountry, sExchange)
				mbChanges = True
			Else
				MsgBox("Could not save Holiday because it already exists.", MsgBoxStyle.Information, "Existing Holiday")
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' The list holds only text, so every row for the current selection is re-read and its title
	''' rebuilt with DisplayHolidays' rules. The first title equal to the selected text is deleted
	''' using its stored GMT times. Returns False when no row matches.
	''' </summary>
	Public Function RemoveHoliday() As Boolean
		
		Dim oDR As Common.DbDataReader
		Dim sSQL As String
		Dim sTitle As String
		Dim dEndTime As Date
		Dim dStartTime As Date
		Dim dOrigStartTime As Date
		Dim dOrigEndTime As Date
		Dim sExchange As String
		Dim eTZ As enuNSTimeZone
		
		
		If msExchange = ALL_EXCHANGES Then
			sExchange = "*"
		Else
			sExchange = msExchange
		End If
		
		eTZ = GetExchangeTimeZone(msCountry, msExchange)
		
		sSQL = "Select * From Holidays Where [Country] = '" & SQLFixup(msCountry) & "' And [Exchange] = '" & SQLFixup(sExchange) & "' Order By [Start Time] ASC"
		
		oDR = gdbExchanges.GetDataReader(sSQL)
		' Finally closes the reader even when Exit Function leaves the loop after a delete.
		Try
			
			While oDR.Read
				dOrigStartTime = modDBUtils.DateScreenForNull(oDR, "Start Time", #1/1/2970#)
				dStartTime = goTZManager.ConvertDate(dOrigStartTime, enuNSTimeZone.enuTZGMT, eTZ, False)
				dOrigEndTime = modDBUtils.DateScreenForNull(oDR, "End Time", #1/1/2970#)
				dEndTime = goTZManager.ConvertDate(dOrigEndTime, enuNSTimeZone.enuTZGMT, eTZ, False)
				
				If DateDiff(Microsoft.VisualBasic.DateInterval.Minute, dStartTime, dEndTime) = TRADE_DAY_MINUTES Then
					sTitle = FormatDateTime(dStartTime, DateFormat.ShortDate)
				ElseIf InStr(1, dStartTime, "AM", vbTextCompare) = 0 And InStr(1, dStartTime, "PM", vbTextCompare) = 0 Then 
					sTitle = CStr(dStartTime) & " 12:00 AM - " & CStr(dEndTime)
				Else
					sTitle = CStr(dStartTime) & " - " & CStr(dEndTime)
				End If
				
				If sTitle = DirectCast(lstHolidays.items.item(lstHolidays.selectedIndex), String) And lstHolidays.GetSelected(lstHolidays.selectedIndex) Then
					sSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='{0}' AND [Exchange]='{1}' AND [Start Time]=#{2}# AND [End Time]=#{3}#", SQLFixup(msCountry), SQLFixup(sExchange), DateFormatToUS(dOrigStartTime), DateFormatToUS(dOrigEndTime))
					gdbExchanges.ExecuteNonQuery(sSQL)
					
					RemoveHoliday = True
					
					Exit Function
				End If
				
			End While 
			
		Finally
			oDR.Close()
		End Try
		
	End Function
	
	
	''' <summary>
	''' True when no row has exactly this country, exchange, start and end. Overlapping but unequal
	''' ranges still count as new.
	''' </summary>
	Private Function NewHoliday(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
		Dim sSQL As String
		Dim lCount As Object
		
		sSQL = "SELECT [Country] FROM [Holidays] WHERE [Country] = '" & SQLFixup(sCountry) & _
			"' AND [Exchange] = '" & SQLFixup(sExchange) & _
			"' AND [Start Time] = #" & DateFormatToUS(dStartDate) & "# AND [End Time] = #" & DateFormatToUS(dEndDate) & "#"
		
		lCount = gdbExchanges.ExecuteScalar(sSQL)
		' An empty result, returned as Nothing or DBNull, means the holiday does not exist yet.
		NewHoliday = lCount Is Nothing OrElse IsDBNull(lCount)
	End Function
	
	''' <summary>
	''' Reads TimeZoneID from ExchangeInfo, falling back to 12 when there is no row or the value is
	''' null. Sorting by [Time Zone] descending decides which row wins when several match.
	''' </summary>
	Private Function GetExchangeTimeZone(ByVal sCountry As String, ByVal sExchange As String) As enuNSTimeZone
		Dim rs As Common.DbDataReader
		Dim sSQL As String
		
		If sExchange = ALL_EXCHANGES Then
			sExchange = "*"
		End If
		sSQL = "SELECT [TimeZoneID] FROM [ExchangeInfo] " & _
				"WHERE [Country] = '" & SQLFixup(sCountry) & "' AND [Name]='" & SQLFixup(sExchange) & "' " & _
				"ORDER BY [Time Zone] DESC"
		rs = gdbExchanges.GetDataReader(sSQL)
		Try
			If rs.Read Then
				GetExchangeTimeZone = modDBUtils.Int16ScreenForNull(rs, "TimeZoneID", 12)
				Exit Function
			Else
				GetExchangeTimeZone = 12
			End If
		Finally
			rs.Close()
		End Try
	End Function
	
	''' <summary>
	''' Returns the exchange's session times as local times of day through the ByRef arguments. If
	''' no Exchanges row matches, the arguments keep their incoming values.
	''' </summary>
	Private Sub GetExchangeSessionTimeInfo(ByVal sCountry As String, ByVal sExchange As String, ByRef dStartTime As Date, ByRef dEndTime As Date)
		
		Dim sSQL As String
		Dim oDR As Common.DbDataReader
		
		If sExchange = ALL_EXCHANGES Then
			sCountry = moTPMgr.DefaultCountry
			sExchange = moTPMgr.DefaultExchange
		End If
		
		sSQL = "Select [Start Time], [End Time] From Exchanges Where [Country] = '" & SQLFixup(sCountry) & "' AND [Name] = '" & SQLFixup(sExchange) & "'"
		
		oDR = gdbExchanges.GetDataReaderEx(sSQL)
		
		If oDR.Read Then
			' dStartTime & dEndTime store the exchange's max session info
			dStartTime = modDBUtils.DateScreenForNull(oDR, "Start Time", #1/1/1970#)
			dEndTime = modDBUtils.DateScreenForNull(oDR, "End Time", #1/1/1970#)
			
			' The zone is looked up after the default substitution, so it belongs to the exchange
			' actually queried.
			Dim eTZ As enuNSTimeZone = GetExchangeTimeZone(sCountry, sExchange)
			dStartTime = goTZManager.ConvertDate(dStartTime, enuNSTimeZone.enuTZGMT, eTZ, False)
			dEndTime = goTZManager.ConvertDate(dEndTime, enuNSTimeZone.enuTZGMT, eTZ, False)
			
			' The ShortTime string round-trip drops the date and seconds, keeping only hours and
			' minutes.
			dStartTime = CDate(FormatDateTime(dStartTime, DateFormat.ShortTime))
			dEndTime = CDate(FormatDateTime(dEndTime, DateFormat.ShortTime))
		End If
		
		oDR.Close()
		
	End Sub
	
	''' <summary>
	''' Inserts one row with #-delimited US-format date literals and writes [Fenvelio] as 0. The
	''' result is always True, and callers ignore it.
	''' </summary>
	Private Function SaveHolidayToDB(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
		Dim sSQL As String
		
		sSQL = "Insert Into Holidays " & "([Country], [Exchange], [Start Time], [End Time], [Fenvelio]) " & "Values('" & SQLFixup(sCountry) & "','" & SQLFixup(sExchange) & "'," & "#" & DateFormatToUS(dStartDate) & "#" & _
			",#" & DateFormatToUS(dEndDate) & "#" & ", 0)"
		
		gdbExchanges.ExecuteNonQuery((sSQL))
		
		SaveHolidayToDB = True
	End Function
End Class
