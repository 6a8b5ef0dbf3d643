' Provides CUtility helpers for several jobs: parsing query strings, formatting and truncating
' dates, caching GA signal blocks, sending SMTP email from INI settings, and uploading a
' size-capped log file to a web service. The four cache methods all lock the shared
' mcolGASignalsCache and build keys with GASignalsKey, so GASignals finds an entry only after
' AddGASignalsToCache has stored one. Email goes from SendAutoTradeEmail to SafeSendEmail and then
' to SendEmail, and each layer reports failure in its own way. Log upload runs from SubmitLogFile
' to LoadLog, and ExtractData and StripString then read fields out of the reply.
Option Compare Text

#Region "Imports"

Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Imports System.Web
Imports System.Windows.Forms
Imports EldeLin
Imports System.Management
Imports Microsoft.Win32
Imports OSUtility.CUtility

#End Region

Partial Public Class CUtility


#Region "Private WinAPI Declarations"

	''' <summary>
	''' Field order follows the Win32 structure of the same name; VB structures default to
	''' sequential layout, so reordering fields would change what native code reads.
	''' </summary>
	Private Structure SECURITY_ATTRIBUTES
		Public nLength As Integer
		Public lpSecurityDescriptor As IntPtr
		Public bInheritHandle As Integer
	End Structure

	''' <summary>
	''' Character count at which LoadLog stops reading lines; the check runs before each line, so
	''' the loaded text can pass this by up to one line.
	''' </summary>
	Private Const LIMITLOGSIZE As Int32 = 256000

	''' <summary>
	''' Unicode CharSet makes the string fields marshal as wide-character pointers, which matches
	''' the wide Win32 form of this structure.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
	Private Structure STARTUPINFO
		Public cb As Int32
		Public lpReserved As String
		Public lpDesktop As String
		Public lpTitle As String
		Public dwX As Int32
		Public dwY As Int32
		Public dwXSize As Int32
		Public dwYSize As Int32
		Public dwXCountChars As Int32
		Public dwYCountChars As Int32
		Public dwFillAttribute As Int32
		Public dwFlags As Int32
		Public wShowWindow As Int16
		Public cbReserved2 As Int16
		Public lpReserved2 As Int32
		Public hStdInput As Int32
		Public hStdOutput As Int32
		Public hStdError As Int32
	End Structure

	Private Structure PROCESS_INFORMATION
		Public hProcess As IntPtr
		Public hThread As IntPtr
		Public dwProcessId As Int32
		Public dwThreadId As Int32
	End Structure

	''' <summary>
	''' sExeFile is marshalled as an inline buffer of 260 characters, so the structure's native size
	''' depends on that SizeConst.
	''' </summary>
	Private Structure PROCESSENTRY32
		Dim dwSize As Int32
		Dim cntUsage As Int32
		Dim th32ProcessID As Int32
		Dim th32DefaultHeapID As Int32
		Dim th32ModuleID As Int32
		Dim cntThreads As Int32
		Dim th32ParentProcessID As Int32
		Dim pcPriClassBase As Int32
		Dim dwFlags As Int32
		<MarshalAs(UnmanagedType.ByValTStr, sizeconst:=260)>
		Dim sExeFile As String
	End Structure

	''' <summary>
	''' Eight 16-bit fields in Win32 order; changing any field to a wider type would break the
	''' native layout.
	''' </summary>
	Private Structure SYSTEMTIME
		Dim wYear As Int16
		Dim wMonth As Int16
		Dim wDayOfWeek As Int16
		Dim wDay As Int16
		Dim wHour As Int16
		Dim wMinute As Int16
		Dim wSecond As Int16
		Dim wMilliseconds As Int16
	End Structure

	''' <summary>
	''' Win32 process access right that allows reading another process's memory.
	''' </summary>
	Private Const PROCESS_VM_READ As Int32 = &H10

#End Region

#Region "Private Classes"

	''' <summary>
	''' Pairs a callback interface with an integer identifier so both can be stored as one object.
	''' </summary>
	Private Class CCallbackData
		'-- Callback
		Friend moFunction As INSGenericCallback
		Friend mnID As Int32
	End Class

	''' <summary>
	''' Cache entry value; AddGASignalsToCache overwrites these two fields in place, so an existing
	''' entry object is reused rather than replaced.
	''' </summary>
	Private Class CGASignals
		Public GASignalsBlock As CStrategyBlockBase ' GA Signals
		Public StrategyLastUpdated As DateTime
	End Class

#End Region

#Region "Private Member Variables"


#End Region

#Region "Public Shared Methods"

	''' <summary>
	''' Splits on "&amp;" and each piece on its first "=" only, then percent-decodes both parts; "+"
	''' is not turned into a space. Example: "x=1&amp;y=a%20b&amp;z&amp;w=p=q" gives x="1", y="a b",
	''' z="", w="p=q". A repeated key gets all of its values, because Add appends. An empty or
	''' Nothing query gives an empty collection. If the catch filter accepts an exception, the error
	''' is logged and the function returns Nothing instead of a collection.
	''' </summary>
	Public Shared Function ParseQueryString(sQuery As String) As NameValueCollection
		Const sPROCNAME As String = "PrasePostBody"
		Dim sHandlerName As String = String.Empty

		Try
			Dim oQueries As NameValueCollection = New NameValueCollection(4)  'This needs to be 4 to minimize collection resizing.
			If Not String.IsNullOrEmpty(sQuery) Then
				Dim aPairs As String() = sQuery.Split("&"c)
				For n As Integer = 0 To aPairs.Length - 1
					' The limit of 2 keeps any later "=" characters inside the value.
					Dim aPair As String() = aPairs(n).Split(New Char() {"="c}, 2)
					Dim sKey As String = Uri.UnescapeDataString(aPair(0))
					Dim sValue As String = If(aPair.Length = 1, String.Empty, Uri.UnescapeDataString(aPair(1)))
					oQueries.Add(sKey, sValue)
				Next
			End If

			Return oQueries
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Returns the date in US format (mm/dd/yyyy).
	''' </summary>
	Public Function DateFormatToUS(dDate As DateTime) As String
		Const sPROCNAME As String = "DateFormatToUS"
		Dim sHandlerName As String = String.Empty

		Try
			'-- Now we can use the modDBUtils version.
			Return modDBUtils.DateFormatToUS(dDate)

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			' When the filter accepts an exception, the function ends after logging and returns
			' Nothing, an empty string reference.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Accepts a 'US-Formatted' Date as a string and returns the format as a date.
	''' </summary>
	Public Function DateStringToUS(sDate As String) As DateTime
		Const sPROCNAME As String = "DateStringToUS"
		Dim sHandlerName As String = String.Empty

		Try
			'-- Now we can use the modDBUtils version.
			Return modDBUtils.DateStringToUS(sDate)

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			' After a logged exception the caller gets Nothing, which for DateTime is 1/1/0001
			' 00:00:00.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Rounds date down to the nearest second
	''' </summary>
	Public Function RoundDateToSeccond(dDate As DateTime, ByRef bRounded As Boolean) As DateTime
		Const sPROCNAME As String = "RoundDateToSeccond"
		Dim sHandlerName As String = String.Empty

		Try
			' Truncates rather than rounds: 10:15:30.750 becomes 10:15:30.000 with bRounded True.
			' Ticks below one millisecond do not count, so such a value is returned unchanged with
			' bRounded False. The rebuilt DateTime has Kind Unspecified, so only a changed value
			' loses a Utc or Local Kind.
			If dDate.Millisecond = 0 Then
				bRounded = False
				Return dDate
			Else
				bRounded = True
				Return New DateTime(dDate.Year, dDate.Month, dDate.Day,
														dDate.Hour, dDate.Minute, dDate.Second)
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Rounds date down to the nearest minute
	''' </summary>
	Public Function RoundDateToMinute(dDate As DateTime, ByRef bRounded As Boolean) As DateTime
		Const sPROCNAME As String = "RoundDateToMinute"
		Dim sHandlerName As String = String.Empty

		Try
			' Seconds and milliseconds are both dropped: 10:15:42.300 becomes 10:15:00 with
			' bRounded True, while 10:15:00.000 is returned as is. The Kind caveat of
			' RoundDateToSeccond applies here too.
			If dDate.Second = 0 And dDate.Millisecond = 0 Then
				bRounded = False
				Return dDate
			Else
				bRounded = True
				Return New DateTime(dDate.Year, dDate.Month, dDate.Day,
														dDate.Hour, dDate.Minute, 0)
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Looks up a cache entry. On a miss it returns Nothing and sets dStrategyLastUpdated to
	''' Date.MinValue, so callers can tell an empty result from a stored one by either output.
	''' Returning from inside SyncLock still releases the lock.
	''' </summary>
	Public Function GASignals(sUniqueID As String, sStrategy As String, ByRef dStrategyLastUpdated As DateTime) As CStrategyBlockBase
		Const sPROCNAME As String = "GASignals"
		Dim sHandlerName As String = String.Empty

		Try

			'Attempt to find the GA Signals in the cache
			Dim sKey As String = GASignalsKey(sUniqueID, sStrategy)

			' All four cache methods lock this same dictionary object, so reads, inserts, removals
			' and clears never interleave.
			SyncLock mcolGASignalsCache
				Dim oGASignalCacheItem As CGASignals = Nothing
				If mcolGASignalsCache.TryGetValue(sKey, oGASignalCacheItem) Then
					dStrategyLastUpdated = oGASignalCacheItem.StrategyLastUpdated
					Return oGASignalCacheItem.GASignalsBlock
				Else
					dStrategyLastUpdated = Date.MinValue
					Return Nothing 'Not found
				End If
			End SyncLock

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Example: ("U1", "Trend") gives "U1-Trend". Because the parts are joined with "-", the pairs
	''' ("A-B", "C") and ("A", "B-C") produce the same key and share one entry.
	''' </summary>
	Private Function GASignalsKey(sUniqueID As String, sStrategy As String) As String
		Return sUniqueID & "-" & sStrategy
	End Function

	''' <summary>
	''' Inserts or overwrites an entry. The lookup and the Add sit inside one lock, so two threads
	''' cannot both add the same key, which would make Add throw.
	''' </summary>
	Public Sub AddGASignalsToCache(sUniqueID As String, sStrategy As String, dStrategyLastUpdated As DateTime, oGASignalsBlock As CStrategyBlockBase)
		Const sPROCNAME As String = "AddGASignalsToCache"
		Dim sHandlerName As String = String.Empty

		Try

			Dim sKey As String = GASignalsKey(sUniqueID, sStrategy)

			SyncLock mcolGASignalsCache
				Dim oGASignalCacheItem As CGASignals = Nothing
				If mcolGASignalsCache.TryGetValue(sKey, oGASignalCacheItem) Then
					'Already exists, we are going to overwrite it.
				Else
					oGASignalCacheItem = New CGASignals
					mcolGASignalsCache.Add(sKey, oGASignalCacheItem)
				End If
				oGASignalCacheItem.GASignalsBlock = oGASignalsBlock
				oGASignalCacheItem.StrategyLastUpdated = dStrategyLastUpdated
			End SyncLock

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Sub

	Public Sub RemoveGASignalsFromCache(sUniqueID As String, sStrategy As String)
		Const sPROCNAME As String = "RemoveGASignalsFromCache"
		Dim sHandlerName As String = String.Empty

		Try

			Dim sKey As String = GASignalsKey(sUniqueID, sStrategy)

			SyncLock mcolGASignalsCache
				' The ContainsKey test means removing a pair that was never cached does nothing.
				If mcolGASignalsCache.ContainsKey(sKey) Then
					mcolGASignalsCache.Remove(sKey)
				End If
			End SyncLock

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Sub

	''' <summary>
	''' Until entries are added again, GASignals returns Nothing for every key.
	''' </summary>
	Public Sub ClearGASignalsCache()
		Const sPROCNAME As String = "ClearGASignalsCache"
		Dim sHandlerName As String = String.Empty

		Try

			SyncLock mcolGASignalsCache
				mcolGASignalsCache.Clear()
			End SyncLock

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Sub

	''' <summary>
	''' Reads the same INI keys as SendEmail and applies the same four checks, so True means
	''' SendEmail will get past its early exits. A stored password that is not valid Base64 makes
	''' FromBase64String throw. If the filter accepts that exception, the function returns False.
	''' </summary>
	Public Shared Function IsEmailConfigured() As Boolean
		Const sPROCNAME As String = "IsEmailConfigured"
		Dim sHandlerName As String = String.Empty

		Try

			Dim sEmailAddress As String = goGlobals.goIni.LoadData("Options", "EmailAddress", "")
			Dim sEmailPassword As String = DecryptTripleDES(Convert.FromBase64String(goGlobals.goIni.LoadData("Options", "EmailPassword", "")))
			Dim sSMTPServer As String = goGlobals.goIni.LoadData("Options", "EmailSMTP", "")
			Dim nPort As Integer = goGlobals.goIni.LoadData("Options", "EmailPort", 587) '-- 587 is the default secured SMTP port per RFC 6409
			Dim bSSL As Boolean = goGlobals.goIni.LoadData("Options", "EmailSSL", False)
			Dim sCCs As String = goGlobals.goIni.LoadData("Options", "EmailCCs", String.Empty)

			If sEmailAddress.Length = 0 Then Return False
			If sEmailPassword.Length = 0 Then Return False
			If sSMTPServer.Length = 0 Then Return False
			' The port defaults to 587 when the key is absent, so this fails only when the setting
			' explicitly holds 0.
			If nPort = 0 Then Return False

			Return True

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Sends an email using the system email code.
	''' </summary>
	Public Shared Sub SendEmail(sSubject As String, sBody As String)
		Const sPROCNAME As String = "SendEmail"
		Dim sHandlerName As String = String.Empty

		Try

			Dim sEmailAddress As String = goGlobals.goIni.LoadData("Options", "EmailAddress", "")
			Dim sEmailPassword As String = DecryptTripleDES(Convert.FromBase64String(goGlobals.goIni.LoadData("Options", "EmailPassword", "")))
			Dim sSMTPServer As String = goGlobals.goIni.LoadData("Options", "EmailSMTP", "")
			Dim nPort As Integer = goGlobals.goIni.LoadData("Options", "EmailPort", 587) '-- 587 is the default secured SMTP port per RFC 6409
			Dim bSSL As Boolean = goGlobals.goIni.LoadData("Options", "EmailSSL", False)
			Dim sCCs As String = goGlobals.goIni.LoadData("Options", "EmailCCs", String.Empty)

			'-- If the email address, password, smtp server, or port are not specified
			'-- then we don't have enough information to send email by SMTP.
			'-- SimpleMAPI is...being disabled.
			If sEmailAddress.Length = 0 Then
				' These exits are silent, with no exception and no log, so SafeSendEmail reports
				' success even though nothing was sent.
				Exit Sub
			ElseIf sEmailPassword.Length = 0 Then
				Exit Sub
			ElseIf sSMTPServer.Length = 0 Then
				Exit Sub
			ElseIf nPort = 0 Then
				Exit Sub
			End If

			'-- Create a SmtpClient class instance.
			Using oClient As New SmtpClient(sSMTPServer)

				'-- Set properties to override defaults
				oClient.UseDefaultCredentials = False
				oClient.EnableSsl = bSSL
				oClient.Port = nPort
				' Credentials is assigned after UseDefaultCredentials because setting that flag to
				' False clears the credentials; swapping these lines would send without the stored
				' login.
				oClient.Credentials = New System.Net.NetworkCredential(sEmailAddress, sEmailPassword)

				'-- Create a MailMessage to send out on the SMTP transport
				Using oMsg As New MailMessage
					' The configured account is both the sender and the recipient, with the
					' application's product name as display name.
					oMsg.From = New MailAddress(sEmailAddress, Application.ProductName)
					oMsg.To.Add(sEmailAddress) '-- The delivery recipient.
					' EmailCCs is comma-separated, and empty pieces such as the middle of
					' "a@x,,b@y" are dropped. A malformed address makes Add throw before anything
					' is sent.
					For Each sCC As String In sCCs.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
						oMsg.CC.Add(sCC) '-- Any additional carbon copied recipients.
					Next
					' MailMessage rejects a subject that contains CR or LF. CRLF pairs are removed
					' first, then any lone CR or LF, so "Error\r\nDetails" becomes "ErrorDetails"
					' with no space added.
					oMsg.Subject = sSubject.Replace(vbNewLine, String.Empty).Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
					oMsg.Body = sBody
					' Send is synchronous, and SMTP failures surface as exceptions that reach the
					' catch below or the caller.
					oClient.Send(oMsg)
				End Using

			End Using

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Sub

	''' <summary>
	''' Sends an email using the system email code, safely (no exceptions).
	''' </summary>
	Public Shared Function SafeSendEmail(sSubject As String, sBody As String, ByRef sError As String) As Boolean
		Const sPROCNAME As String = "SafeSendEmail"
		Dim sHandlerName As String = String.Empty

		Try

			' The inner catch takes any exception that escapes SendEmail, logs it, and returns its
			' message in sError. Exceptions that SendEmail handles itself never reach here, so
			' True only means SendEmail returned.
			Try
				' sError is cleared first, so a successful call always leaves it empty.
				sError = String.Empty
				SendEmail(sSubject, sBody)
				Return True
			Catch ex As Exception
				modOTError.LogException(ex, True)
				sError = ex.Message
				Return False
			End Try

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

	''' <summary>
	''' Sends an email to log that an AutoTrade error has occurred.
	''' </summary>
	Public Shared Function SendAutoTradeEmail(sSubject As String, sBody As String) As Boolean
		Const sPROCNAME As String = "SendAutoTradeEmail"
		Dim sHandlerName As String = String.Empty

		Try

			Dim sError As String = String.Empty

			Try

				Dim bResult As Boolean

				' Appends to the log file, creating the file if needed. The email is sent inside
				' this Using block, so if the file cannot be opened, for example because the
				' Brokerage folder is missing, nothing is sent and the function returns False.
				Using sw As New StreamWriter(modAppUtils.UserAppPath & "\Brokerage\AutoTradeEmailLog.txt", True)

					sw.WriteLine(Now.Date.ToShortDateString & " " & Now.ToLongTimeString & " - Sending AutoTrade Error Email...")
					sw.WriteLine("Subject: " & sSubject)
					sw.WriteLine("Content: " & sBody)

					' The send happens while the file is open, so the request lines and the
					' outcome line land together in one entry.
					bResult = SafeSendEmail(sSubject, sBody, sError)

					If bResult Then
						sw.WriteLine(Now.Date.ToShortDateString & " " & Now.ToLongTimeString & " - Email Successfully Sent.")
					Else
						sw.WriteLine(Now.Date.ToShortDateString & " " & Now.ToLongTimeString & " - Send Email Failure: " & sError)
					End If

					' An 80-character line of "=" separates one entry from the next.
					sw.WriteLine(New String("="c, 80))

				End Using

				Return bResult

			Catch ex As Exception
				modOTError.LogException(ex, True)
				sError = ex.Message
				Return False
			End Try

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
		End Try
	End Function

    ''' <summary>
    ''' Posts the named log file as the form field "LogFile" and reads the ByRef outputs from the
    ''' reply. For a reply of "True;abc" &amp; CrLf &amp; "KBArticle;p1" &amp; CrLf, sVersion is
    ''' "abc" with bFixed True, and sKBPage is "p1" with bKBArticle True. If the connection fails or
    ''' the log is empty, all four outputs are left as the caller passed them.
    ''' </summary>
    Public Shared Sub SubmitLogFile(sLogFileName As String, ByRef sVersion As String, ByRef bFixed As Boolean, ByRef bKBArticle As Boolean, ByRef sKBPage As String)
        Dim sHandlerName As String = String.Empty

        Try
            Dim sFileCheck As String
            Dim oPOSTData As NameValueCollection = New NameValueCollection
            Dim sHTTPResponse As String
            Dim sLogText As String

            Using oInet As CInet = New CInet(15, False)
                With oInet
                    If Not .ConnectionError Then
                        ' Dir returns the bare file name when the file exists and an empty string
                        ' otherwise; here it only feeds the log message.
                        sFileCheck = Dir(modAppUtils.UserAppPath & "\" & sLogFileName)
                        modOTError.Log("Sending: " & modAppUtils.UserAppPath & "\" & sFileCheck & " ...")
                        sLogText = LoadLog(modAppUtils.UserAppPath & "\" & sLogFileName)
                        If Len(sLogText) > 0 Then
                            oPOSTData.Add("LogFile", sLogText)
                            sHTTPResponse = .PostData("http://www.logservice.example/bin_Logging/QAOTLog.asp", oPOSTData)
                            sVersion = ExtractData("True;", ControlChars.CrLf, sHTTPResponse)
                            bFixed = (Len(sVersion) > 0)
                            sKBPage = ExtractData("KBArticle;", ControlChars.CrLf, sHTTPResponse)
                            bKBArticle = (Len(sKBPage) > 0)
                            ' A reply whose first five characters are "False", in any case, is
                            ' logged as a failure; the outputs have already been set from whatever
                            ' markers the reply held.
                            If StrComp(Mid$(sHTTPResponse, 1, 5), "False", vbTextCompare) = 0 Then
                                modOTError.Log("Unable to send log. Result: " & sHTTPResponse)
                            End If
                        Else
                            modOTError.Log("No data to send.")
                        End If
                    Else
                        modOTError.Log("Unable to connect to web service log.")
                    End If
                End With
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sHandlerName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHandlerName, False)
        End Try
    End Sub

	''' <summary>
	''' Load log into memory, truncating it at the internal size limit.
	''' </summary>
	''' <returns>String of formatted text.</returns>
    Private Shared Function LoadLog(sPath As String) As String
        Const sPROCNAME As String = "LoadLogs"

        Dim sText As String = ""
        Dim sLine As String
        Dim nFileNum As Integer

        ' A missing file returns an empty string, which SubmitLogFile treats as nothing to send.
        If Len(Dir(sPath)) = 0 Then
            '-- Missing file
            LoadLog = ""
        Else
            '-- Get a file number (FreeFile method returns next available descriptor)
            nFileNum = FreeFile()

            ' FreeFile supplies an unused file number, and the FileClose below releases it.
            FileOpen(nFileNum, sPath, OpenMode.Input, OpenAccess.Read)

            '-- we will truncate any data exceeding our internal limit
            While Not EOF(nFileNum) And Len(sText) < LIMITLOGSIZE
                '-- Read one line of text
                sLine = LineInput(nFileNum)

                ' Every line ends with CRLF whatever the file's own line endings were. Example: at
                ' 255,990 characters a 100-character line still gets read, which gives 256,092,
                ' and the loop then stops.
                sText = sText & sLine & vbCrLf
            End While

            If Len(sText) >= LIMITLOGSIZE Then
                ' The note reports 256000 \ 1024 = 250 kB. It is added whenever the length reaches
                ' the limit, even if the file ended exactly there.
                sText = sText & "--- File Cutoff. Limiting size to about " & CStr(LIMITLOGSIZE \ 1024) & "kB ---"
            End If

            FileClose(nFileNum)

            LoadLog = sText
        End If
    End Function

    ''' <summary>
    ''' Finds the first case-insensitive match of sLeftSearch, then the next sRightSearch after it,
    ''' and returns the text between them. For "True;abc" &amp; CrLf: the match is at 1, nLeft = 1 +
    ''' 5 = 6, nRight = 9, so Mid takes 3 characters, "abc". If either marker is missing, or the
    ''' data is Nothing, the result is empty.
    ''' </summary>
    Private Shared Function ExtractData(sLeftSearch As String, sRightSearch As String, sLogData As String) As String

        Dim nLeft As Integer
        Dim nOffset As Integer
        Dim nRight As Integer
        '-- Find end of the ExtractData search string
        nOffset = Len(sLeftSearch)
        '-- Locate the search item after the text
        nLeft = InStr(1, sLogData, sLeftSearch, vbTextCompare)

        If nLeft = 0 Then
            ExtractData = ""
        Else
            '-- Locate the starting point of the string extration
            nLeft = nLeft + nOffset
            '-- Locate the end of our string extration
            nRight = InStr(nLeft, sLogData, sRightSearch, vbTextCompare)

            If nRight = 0 Then
                ExtractData = ""
            Else
                '-- Clean off any blank spaces or control characters in the string
                ExtractData = StripString(LTrim(RTrim(Mid(sLogData, nLeft, nRight - nLeft))))
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes character codes 0 through 16 except code 10, which becomes ": ", so "a" &amp; vbLf
    ''' &amp; "b" becomes "a: b". Tab and CR are deleted outright.
    ''' </summary>
    Private Shared Function StripString(sData As String) As String
        Dim nStep As Int16 = 0

        While nStep <= 16
            Select Case nStep
                Case 10
                    sData = Replace(sData, Chr(nStep), ": ", 1)
                Case Else
                    sData = Replace(sData, Chr(nStep), "", 1)
            End Select
            nStep = nStep + 1
        End While

        StripString = sData

    End Function

#End Region

#Region "End of CUtility"

#End Region

End Class
