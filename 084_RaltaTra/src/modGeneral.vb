Option Strict On
Option Explicit On

Imports RaltaTra.modDataGlobal
Imports EldeLin.modGeneralx
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modStringUtils

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Each routine with a FilterNativeException handler logs the exception only when the filter
''' accepts it. After logging, it returns the default for its type (Nothing, 0 or an empty
''' MsgBoxResult).
''' </summary>
Public Module modGeneral


	Public Enum enuFundsGroups
		All
		AL
		MZ
	End Enum

#Region "DALRIZA.INI functions"

	Private Declare Function NativeGPPS Lib "kernel32" _
				Alias "GetPrivateProfileStringA" _
				(ByVal sSection As String, _
					ByVal sItem As String, _
					ByVal sDefault As String, _
					ByVal lpReturnedString As String, _
					ByVal nSize As Integer, _
					ByVal lpFileName As String) As Integer


	Private Declare Function NativeWPPS Lib "kernel32" _
				Alias "WritePrivateProfileStringA" _
				(ByVal sSection As String, _
					ByVal sItem As String, _
					ByVal sValue As String, _
					ByVal sFileName As String) As Integer

	Private Declare Function NativeGPPI Lib "kernel32" _
				Alias "GetPrivateProfileIntA" _
				(ByVal sSection As String, _
					ByVal sItem As String, _
					ByVal nDefault As Integer, _
					ByVal lpFileName As String) As Integer

#End Region

	''' <summary>
	''' Non-blocking, but otherwise same as MsgBox. Allows the UI thread to respond to other calls. 
	''' </summary>
	''' <param name="sMessage"></param>
	''' <param name="nStyle"></param>
	''' <param name="sTitle"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function NSMsgBox(ByVal sMessage As String, ByVal nStyle As MsgBoxStyle, _
		ByVal sTitle As String) As MsgBoxResult

		Const sPROC As String = "NSMsgBox"
		Dim sNativeStack As String = String.Empty

		Try
			'if in server, the msgbox should be prompted immediately.
			If gbServerScans Then
				' Server scans have no scan control to route through, so the standard modal
				' MsgBox is shown directly.
				NSMsgBox = MsgBox(sMessage, nStyle, sTitle)
			Else
				' Otherwise the message goes through the scan control, which lets the UI
				' thread keep handling other calls.
				NSMsgBox = gctlLanraFen.MsgBox(sMessage, nStyle, sTitle)
			End If
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' Returns the location where the product is supposed to save application specific data.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCommonApplicationDirectory() As String

		Const sPROC As String = "GetCommonApplicationDirectory"
		Dim sNativeStack As String = String.Empty

		Try
			Dim oUt As New OSUtility.CUtility
			Return oUt.GetDirectoryCommonApplicationData
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' Returns the DALRIZA.INI file. This file is located in the common application location.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDalrizaIniFile() As String

		Const sPROC As String = "GetDalrizaIniFile"
		Dim sNativeStack As String = String.Empty

		Try
			' If the common data directory comes back as Nothing, this yields "\DALRIZA.INI".
			Return GetCommonApplicationDirectory() & "\" & "DALRIZA.INI"
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' Returns the omni data path stored in the DALRIZA.INI file.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetOmniDataPath() As String

		Const sPROC As String = "GetOmniDataPath"
		Dim sNativeStack As String = String.Empty

		Try
			Return GetOmniDataPath(GetDefaultOmniDataPath())
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function 'GetOmniDataPath

	''' <summary>
	''' Returns the omni data path stored in the DALRIZA.INI file.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetOmniDataPath(ByVal sDefaultPath As String) As String

		Const sPROC As String = "GetOmniDataPath"
		Dim sNativeStack As String = String.Empty

		Try
			' The default is used only when the Path key is absent. A Path= entry with nothing
			' after it returns an empty string, not the default.
			Return LoadStringFromIni(GetDalrizaIniFile(), _
				"OmniData", "Path", sDefaultPath)

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function 'GetOmniDataPath

	''' <summary>
	''' Sets the omni data path stored in the DALRIZA.INI file.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Sub SetOmniDataPath(ByVal sPath As String)

		Const sPROC As String = "SetOmniDataPath"
		Dim sNativeStack As String = String.Empty

		Try
			SaveStringToIni(GetDalrizaIniFile(), _
				"OmniData", "Path", sPath)

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' validates that the required path is intact and basic starting globals are defined
	''' </summary>
	''' <remarks></remarks>
	Public Sub InitializeGlobals(ByVal bData As Boolean, ByVal bMaintenance As Boolean, ByVal bForce As Boolean)

		Const sPROC As String = "InitializeGlobals"
		Dim sNativeStack As String = String.Empty

		Try
			InitializeVendorUtils()
			' Maintenance runs skip computer identification entirely.
			If Not bMaintenance Then SetComputerId()
			' Data globals are set up only after the vendor translation is in place.
			If bData Then Call InitializeDataGlobals(bMaintenance, bForce)
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub 'InitializeGlobals

	''' <summary>
	''' cleanup function to be called when the application terminates
	''' </summary>
	''' <remarks></remarks>
	Public Sub TerminateGlobals()

		Const sPROC As String = "TerminateGlobals"
		Dim sNativeStack As String = String.Empty

		Try
			TerminateVendorUtils()
			TerminateDataGlobals()
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub 'TerminateGlobals

	''' <summary>
	''' initializes vendor utils
	''' </summary>
	''' <remarks></remarks>
	Public Sub InitializeVendorUtils()

		Const sPROC As String = "InitializeVendorUtils"
		Dim sNativeStack As String = String.Empty
		Dim sTranDB As String

		Try
			'check if already initialized
			If mnTranslation <> enuVendor.enuNoVendor Then Exit Sub

			'get vendors util instance
			moTranslation = OSVendorUtils.CVendorsUtils.GetInstance

			'init vendor translation database
			sTranDB = gsPath & "\Database\Vendors.otd"
			' Dir returns an empty string when the file does not exist.
			If Len(Dir(sTranDB)) > 0 Then
				moTranslation.InitDatabase(sTranDB)
			Else
				' Clearing this keeps the early-exit guard from treating the failed attempt as
				' initialized, so a later call tries again.
				mnTranslation = enuVendor.enuNoVendor
				Throw New FileNotFoundException("Vendors translation database not found(" & _
					sTranDB & "). Indexes will not work!!!", sTranDB) 'this error is mandatory
			End If

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' initializes the computer identifier
	''' </summary>
	''' <remarks></remarks>
	Public Sub SetComputerId()

		Const sPROC As String = "SetComputerId"
		Dim sNativeStack As String = String.Empty

		' "ERROR!" is non-empty, so a failed lookup is kept just like a real ID and is not
		' retried until gsComputerId is cleared.
		Try
			'check if already initialized
			If gsComputerId.Length <> 0 Then Exit Sub

			'set the computer id
			gsComputerId = GetComputerID()

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' terminates vendor utils object
	''' </summary>
	''' <remarks></remarks>
	Public Sub TerminateVendorUtils()

		Const sPROC As String = "TerminateVendorUtils"
		Dim sNativeStack As String = String.Empty

		Try
			'terminate vendor utils
			If Not (moTranslation Is Nothing) Then _
					moTranslation.Dispose()

			' The field is cleared whether or not an instance existed, so a repeated terminate
			' does nothing more.
			moTranslation = Nothing
			' This resets the guard so that InitializeVendorUtils builds a new instance on its
			' next call.
			mnTranslation = enuVendor.enuNoVendor


		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' returns the vendor symbol
	''' </summary>
	''' <param name="sSymbol"></param>
	''' <param name="sCountry"></param>
	''' <param name="sExchange"></param>
	''' <param name="nSymbolType"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function VendorSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
		ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

		Const sPROC As String = "VendorSymbol"
		Dim sNativeStack As String = String.Empty

		Try
			If Not (moTranslation Is Nothing) Then
				' TSX symbols go through vendor 14 with no source name. All other types go
				' through vendor 11 with "PrilaVik".
				If nSymbolType = enuSymbolType.enuSymbolTypeStock Then
					VendorSymbol = moTranslation.VendorSymbol(CInt("14"), _
						String.Empty, sSymbol, sCountry, sExchange, nSymbolType)
				Else
					VendorSymbol = moTranslation.VendorSymbol(CInt("11"), _
						"PrilaVik", sSymbol, sCountry, sExchange, nSymbolType)
				End If
			Else
				' Without an initialized translation object, the symbol passes through
				' unchanged.
				VendorSymbol = sSymbol
			End If

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	Function DalrizaSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
		ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

		Const sPROC As String = "DalrizaSymbol"
		Dim sNativeStack As String = String.Empty

		Try
			' Symbols are already in this form and are returned unchanged.
			Return sSymbol

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' retrieve a string from an INI file
	''' </summary>
	''' <param name="sPath"></param>
	''' <param name="sSection"></param>
	''' <param name="sItem"></param>
	''' <param name="sDefault"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function LoadStringFromIni(ByVal sPath As String, _
		ByVal sSection As String, _
		ByVal sItem As String, _
		ByVal sDefault As String) As String

		Const sPROC As String = "LoadStringFrom.txt"
		Dim sNativeStack As String = String.Empty

		Dim sValue As String 'the string that is read from the ini file
		' This is a character count from the ANSI profile API, not including the terminating
		' NUL.
		Dim nBytes As Integer 'bytes that have actually been copied
		Dim nSize As Integer 'total bytes that should be copied

		' GetPrivateProfileString truncates a value that does not fit and then returns nSize -
		' 1, so the buffer grows by 50 until the count falls below that. For a 120-character
		' value: size 50 returns 49, size 100 returns 99, and size 150 returns 120, which ends
		' the loop.
		Try
			'read until we read the entire string
			Do
				'increase the value size
				nSize = nSize + 50

				'initialize the string to the proper size
				sValue = New String(ChrW(0), nSize)

				'read the string into value and get the actual size of the string written
				nBytes = GPPS(sSection, sItem, sDefault, sValue, nSize, sPath)

				'continue until fewer bytes than size are copied to the string
			Loop While nBytes >= nSize - 1

			'trim string of leading and trailing spaces.
			LoadStringFromIni = Trim(CString(sValue))

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' save a string to an INI file
	''' </summary>
	''' <param name="sPath"></param>
	''' <param name="sSection"></param>
	''' <param name="sItem"></param>
	''' <param name="sValue"></param>
	''' <remarks></remarks>
	Sub SaveStringToIni(ByVal sPath As String, _
		ByVal sSection As String, _
		ByVal sItem As String, _
		ByVal sValue As String)

		Const sPROC As String = "SaveStringTo.txt"
		Dim sNativeStack As String = String.Empty

		Try
			WPPS(sSection, sItem, sValue, sPath)

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' load an int from an INI file
	''' </summary>
	''' <param name="sPath"></param>
	''' <param name="sSection"></param>
	''' <param name="sItem"></param>
	''' <param name="nDefault"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function LoadIntFromIni(ByVal sPath As String, _
		ByVal sSection As String, _
		ByVal sItem As String, _
		ByVal nDefault As Integer) As Integer

		Const sPROC As String = "LoadIntFrom.txt"
		Dim sNativeStack As String = String.Empty

		Try
			' A missing key yields nDefault.
			LoadIntFromIni = GPPI(sSection, sItem, nDefault, sPath)

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' save an int to an INI file
	''' </summary>
	''' <param name="sPath"></param>
	''' <param name="sSection"></param>
	''' <param name="sItem"></param>
	''' <param name="nValue"></param>
	''' <remarks></remarks>
	Sub SaveIntToIni(ByVal sPath As String, _
		ByVal sSection As String, _
		ByVal sItem As String, _
		ByVal nValue As Integer)

		Const sPROC As String = "SaveIntTo.txt"
		Dim sNativeStack As String = String.Empty
		Dim sUS As String

		Try
			' The profile API stores only strings, so the number is written in text form.
			sUS = NumericToUS(nValue)
			WPPS(sSection, sItem, sUS, sPath)
		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Sub

	''' <summary>
	''' converts from C style string
	''' </summary>
	''' <param name="sz"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function CString(ByVal sz As String) As String

		Const sPROC As String = "CString"
		Dim sNativeStack As String = String.Empty

		Dim nNulPos As Integer

		Try
			' Only the text before the first NUL is kept. A string without a NUL is returned
			' as is.
			nNulPos = InStr(sz, vbNullChar)
			If nNulPos > 0 Then _
				sz = Left$(sz, nNulPos - 1)

			CString = sz

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' returns the computer identifier: the MAC address of the machine, or its
	''' IP address when no MAC address is available.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetComputerID() As String

		Const sPROC As String = "GetComputerID"
		Dim sNativeStack As String = String.Empty
		Dim sIP As String
		Dim oHost As System.Net.IPHostEntry

		Try

			Try

				'first try to get the MAC address
				sIP = GetMACAddress("-"c)

				'get the ip address from the host entry
				If sIP.Length = 0 Then

					' This is the fallback when no MAC address is found. The first address of
					' the local host entry is used, which may be IPv4 or IPv6.
					oHost = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName)

					If oHost Is Nothing Then

						' "ERROR!" is the failure result callers receive in place of an ID.
						GetComputerID = "ERROR!"
						Exit Function

					ElseIf oHost.AddressList.Length = 0 Then

						GetComputerID = "ERROR!"
						Exit Function

					Else

						sIP = oHost.AddressList(0).ToString()

						If sIP.Length = 0 Then

							GetComputerID = "ERROR!"
							Exit Function

						End If

					End If

				End If

				GetComputerID = sIP

			Catch exc As Exception

				' On Win9x platforms the exception message is left out of the log.
				If System.Environment.OSVersion.Platform = PlatformID.Win32Windows Then
					Log("GetComputerID error: WIN95/98 OS, so the actual error is not logged.")
				Else
					Log("GetComputerID error: " & exc.Message)
				End If

				GetComputerID = "ERROR!"
			End Try

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' Returns the MAC address of the machine
	''' </summary>
	''' <remarks></remarks>
	Public Function GetMACAddress(ByVal cDelimiter As Char) As String

		Const sPROC As String = "GetMACAddress"
		Dim sNativeStack As String = String.Empty

		Try

			Try

				' Adapters come in WMI enumeration order, and the first IP-enabled one wins.
				' On a machine with several adapters, the ID depends on that order.
				Dim osSearcher As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
				Dim osObjCollection As System.Management.ManagementObjectCollection
				osObjCollection = osSearcher.Get

				For Each osObj As System.Management.ManagementObject In osObjCollection
					If CType(osObj("IPEnabled"), Boolean) = True Then
						' WMI reports the MAC address with colons, for example
						' "00:1A:2B:3C:4D:5E". With "-" that becomes "00-1A-2B-3C-4D-5E". A
						' null MacAddress throws here, is caught below and ends in "".
						Return CType(osObj("MacAddress"), String).Replace(":", cDelimiter)
					End If
				Next

			Catch exc As Exception
				If System.Environment.OSVersion.Platform = PlatformID.Win32Windows Then
					Log("GetMACAddress error: WIN95/98 OS, so the actual error is not logged.")
				Else
					Log("GetMACAddress error: " & exc.Message)
				End If
			End Try

			' An empty string means no IP-enabled adapter was found or the WMI query failed.
			' GetComputerID relies on this to fall back to the IP address.
			Return ("")

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' returns the Dalriza connection handle
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetConnectionHandle() As Integer

		Const sPROC As String = "GetConnectionHandle"
		Dim sNativeStack As String = String.Empty

		Try
			' Handles only grow, and each call advances the shared counter by one.
			Return System.Threading.Interlocked.Increment(mnConnectionHandle)

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	Public Function GetOmniScanProductName() As String

		Const sPROC As String = "GetOmniScanProductName"
		Dim sNativeStack As String = String.Empty

		Try

			Dim sName As String = GetProductName()
			' The executable name is used when no product name is set, so the result is empty
			' only if that is empty as well.
			If sName Is Nothing OrElse sName.Length = 0 Then sName = GetEXEName()

			Return sName

		Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
			LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack)
		End Try

	End Function

	''' <summary>
	''' Returns the default omni data path, a folder beside the application's folder.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetDefaultOmniDataPath() As String

		' AppPath must contain a backslash. Otherwise the loop runs it down to an empty
		' string, and Left is then given a negative length and throws; there is no handler
		' here.
		Dim sDefaultPath As String = AppPath

		' This strips trailing characters back to the last backslash. "C:\Apps\Scan" becomes
		' "C:\Apps\", which gives "C:\Apps\OmniData". If AppPath already ends in a backslash
		' nothing is stripped, and the folder lands inside the application folder.
		While Right(sDefaultPath, 1) <> "\"
			sDefaultPath = Left(sDefaultPath, Len(sDefaultPath) - 1)
		End While

		Return sDefaultPath & "OmniData"

	End Function

	''' <summary>
	''' we just basically swallow the socket and the NS errors. rethrow everything else.
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Friend Sub CheckException(ByVal e As Exception, ByVal bReport As Boolean, _
		ByVal bGenerateError As Boolean, ByVal sTitle As String)

		Dim bThrow As Boolean
		Dim nError As enuNSError

		' bGenerateError forces a rethrow even for socket and NS errors.
		If bGenerateError Then
			bThrow = True
		ElseIf CNSException.IsSocketException(e) Then
			bThrow = False
		ElseIf CNSException.IsNSError(e, nError) Then
			bThrow = False

			'if user has aborted, don't prompt the message again
			If nError = enuNSError.enuUserAbort Then bReport = False
		Else
			bThrow = True
		End If

		If bThrow Then
			' The original exception is kept as the inner exception of the wrapper.
			Throw New OSUtility.CException(e.Message, e)

		ElseIf bReport Then
			'report the error
			Report(sTitle & " - " & e.Message)
		End If

	End Sub


End Module
