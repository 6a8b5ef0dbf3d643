' Converts .NET Image, Cursor and Font objects to and from their OLE forms: IPicture,
' IPictureDisp, IFont and IFontDisp. Each public Shared method creates a CAxHost, calls the
' matching instance method on it, and disposes the host when the Using block ends. CAxHost is
' needed because the conversion helpers it calls are protected members of AxHost, so only a
' derived class can reach them. Errors go through a shared exception filter, and when one is
' caught and logged the function returns Nothing.
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports stdole

Public Class COleConvertor

	<CLSCompliant(False)> Public Shared Function IPictureDispFromPicture(ByVal oImage As Image) As IPictureDisp
		' The When filter runs before the stack unwinds, while Marshal.GetExceptionPointers can
		' still see the native exception context. sError is passed to FilterNativeException, and
		' its text is added after the logged stack trace. If the filter returns False, the
		' exception goes on to the caller. If the exception is caught and logged, execution
		' reaches the end of the function with no Return, so the result is Nothing.
		Dim sError As String = String.Empty

		Try
			' Each call builds its own host.
			Using oAxHost As New CAxHost()
				' If the conversion fails with an ExternalException, CAxHost handles it and
				' returns an empty picture, so that failure never reaches the filter below.
				Dim oPictureDisp As IPictureDisp = oAxHost.IPictureDispFromPicture(oImage)
				Return oPictureDisp
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	<CLSCompliant(False)> Public Shared Function IPictureDispFromCursor(ByVal oCursor As Cursor) As IPictureDisp
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oPictureDisp As IPictureDisp = oAxHost.IPictureDispFromCursor(oCursor)
				Return oPictureDisp
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	''' <summary>
	''' This path has no empty-picture fallback, unlike the two IPictureDisp conversions, so any
	''' conversion error reaches the exception filter.
	''' </summary>
	<CLSCompliant(False)> Public Shared Function IPictureFromPicture(ByVal oImage As Image) As IPicture
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oPicture As IPicture = oAxHost.IPictureFromPicture(oImage)
				Return oPicture
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	''' <summary>
	''' The IPictureDisp is passed on as it is; the same AxHost helper also handles the IPicture
	''' case in PictureFromIPicture.
	''' </summary>
	<CLSCompliant(False)> Public Shared Function PictureFromIPictureDisp(ByVal oPicture As IPictureDisp) As Image
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oImage As Image = oAxHost.PictureFromIPictureDisp(oPicture)
				Return oImage
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	<CLSCompliant(False)> Public Shared Function PictureFromIPicture(ByVal oPicture As IPicture) As Image
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oImage As Image = oAxHost.PictureFromIPicture(oPicture)
				Return oImage
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	''' <summary>
	''' The four font methods follow the same pattern. CAxHost gives them no fallback, so errors
	''' reach the filter, and a caught error returns Nothing.
	''' </summary>
	<CLSCompliant(False)> Public Shared Function FontFromIFontDisp(ByVal oIFont As IFontDisp) As Drawing.Font
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oFont As Drawing.Font = oAxHost.FontFromIFontDisp(oIFont)
				Return oFont
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	<CLSCompliant(False)> Public Shared Function FontFromIFont(ByVal oIFont As IFont) As Drawing.Font
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oFont As Drawing.Font = oAxHost.FontFromIFont(oIFont)
				Return oFont
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	<CLSCompliant(False)> Public Shared Function IFontDispFromFont(ByVal oFont As Drawing.Font) As IFontDisp
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oFontDisp As IFontDisp = oAxHost.IFontDispFromFont(oFont)
				Return oFontDisp
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	<CLSCompliant(False)> Public Shared Function IFontFromFont(ByVal oFont As Drawing.Font) As IFont
		Dim sError As String = String.Empty

		Try
			Using oAxHost As New CAxHost()
				Dim oIFont As IFont = oAxHost.IFontFromFont(oFont)
				Return oIFont
			End Using
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace() & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
		End Try
	End Function

	''' <summary>
	''' Inherits from AxHost only to reach its protected Shared conversion helpers. Each instance
	''' method casts and forwards one call, and no member here creates or shows an ActiveX control.
	''' </summary>
	Friend Class CAxHost : Inherits AxHost

		Public Sub New()
			' AxHost has no parameterless constructor, so a CLSID string must be passed; no member
			' of this class reads it.
			MyBase.New("00000000-0000-0000-0000-000000000000")
		End Sub

		Public Function IPictureDispFromCursor(ByVal oCursor As Cursor) As IPictureDisp
			Try
				Return CType(GetIPictureFromCursor(oCursor), IPictureDisp)
			Catch ex As ExternalException
				' An ExternalException (a COM or native failure) becomes a new, empty StdPicture,
				' so the caller gets a picture object instead of an exception.
				Return CType(New StdPictureClass(), IPictureDisp)
			End Try
		End Function
		Public Function IPictureDispFromPicture(ByVal oImage As Image) As IPictureDisp
			Try
				Return CType(GetIPictureDispFromPicture(oImage), IPictureDisp)
			Catch ex As ExternalException
				Return CType(New StdPictureClass(), IPictureDisp)
			End Try
		End Function
		''' <summary>
		''' There is no Try block here, so a failure goes on to the exception filter in the Shared
		''' wrapper.
		''' </summary>
		Public Function IPictureFromPicture(ByVal oImage As Image) As IPicture
			Return CType(GetIPictureFromPicture(oImage), IPicture)
		End Function
		Public Function PictureFromIPictureDisp(ByVal oImage As IPictureDisp) As Image
			Return GetPictureFromIPicture(oImage)
		End Function
		Public Function PictureFromIPicture(ByVal oImage As IPicture) As Image
			Return GetPictureFromIPicture(oImage)
		End Function
		Public Function IFontDispFromFont(ByVal oFont As Drawing.Font) As IFontDisp
			Return CType(GetIFontDispFromFont(oFont), IFontDisp)
		End Function
		Public Function IFontFromFont(ByVal oFont As Drawing.Font) As IFont
			Return CType(GetIFontFromFont(oFont), IFont)
		End Function
		Public Function FontFromIFontDisp(ByVal oIFont As IFontDisp) As Drawing.Font
			Return GetFontFromIFontDisp(oIFont)
		End Function
		Public Function FontFromIFont(ByVal oIFont As IFont) As Drawing.Font
			Return GetFontFromIFont(oIFont)
		End Function

	End Class	' class CAxHost


End Class
