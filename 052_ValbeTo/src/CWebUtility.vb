' Downloads a web INI file at most once per instance and opens web addresses. GetWebINIFile reads
' a connect URL to confirm the site answers, then reads the INI URL. It writes the file only when
' both reads succeed and the content contains a marker string. mbDownloaded stops later downloads,
' and mbSawWebError stops later attempts unless bRetry is set. Text comparison makes the marker
' check case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices
Imports OSUtility

Public Class CWebUtility
	''' <summary>
	''' Passed to CInet for both reads.
	''' </summary>
	Private Const TIME_OUT As Integer = 30

	Private mbDownloaded As Boolean
	Private mbSawWebError As Boolean

	Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Int32, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Int32) As Int32


	' Download the web ini file and save it to sWebIniFile
	Public Sub GetWebINIFile(ByVal sWebIniFile As String, ByVal sUrlConnect As String, ByVal sUrlWebIni As String, ByVal bRetry As Boolean)

		Dim sContents As String
		Dim oFileInfo As FileInfo

		Dim oWriter As StreamWriter

		Dim sError As String = String.Empty

		Dim oInet As CInet
		Dim lbError As Boolean
		Dim bConnected As Boolean
		Dim bValid As Boolean


		Try

			If mbDownloaded Then
				Exit Sub
			End If

			' After any earlier attempt has run, only a call with bRetry set tries again.
			If mbSawWebError And (bRetry = False) Then Exit Sub

			oInet = New CInet(TIME_OUT, False)
			' This is set before the reads and never cleared, so it marks that an attempt was
			' made, whatever its result.
			mbSawWebError = True

			' ##########################################
			' Try to reed the site we are about to read
			' ##########################################
			bConnected = (Len(oInet.ReadURL(sUrlConnect, lbError)) > 0) And (lbError = False)

			sContents = oInet.ReadURL(sUrlWebIni, lbError)

			' The content must be longer than 10 characters; a 10-character reply is rejected even
			' when both reads report no error.
			bValid = bConnected And (Len(sContents) > 10) And (lbError = False)

			oInet.Dispose()

			'######################################
			'Now we can process the Web Contents
			'######################################

			If Not bValid Then Exit Sub

			'Is this a Web Not found message?
			If InStr(1, sContents, "RallaLor", CompareMethod.Text) = 0 Then
				' Web error page or Web Maintance page!
				Exit Sub

			Else

				'We know at this point we read a web page, and have some code copy it

				Try
					' Clearing attributes such as read-only lets the delete below succeed; a
					' failure here, for example a missing file, is ignored.
					SetAttr(sWebIniFile, FileAttribute.Normal)

				Catch ex As Exception

				End Try

				oFileInfo = New FileInfo(sWebIniFile)
				If oFileInfo.Exists Then
					oFileInfo.Delete()

				End If

				oWriter = File.CreateText(sWebIniFile)

				oWriter.Write(sContents)

				oWriter.Close()
				' This is set only after the file has been written, so a failed write leaves later
				' calls free to try again when bRetry is set.
				mbDownloaded = True


			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Sub

	Public Shared Sub JumpToWeb(ByVal sPage As String, ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String)

		Dim sError As String = String.Empty

		Try
			Dim sURL As String


			sURL = OSUtility.CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)

			sURL = sURL & sPage

			OSUtility.CUtility.OpenAddress(sURL)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Sub

	Public Shared Sub JumpToWeb(ByVal sURL As String)

		Dim sError As String = String.Empty

		Try

			OSUtility.CUtility.OpenAddress(sURL)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Sub
End Class
