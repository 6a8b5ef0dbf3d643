' Exposes the Windows Forms clipboard to COM callers, writing and reading plain text and
' comma-separated text. Each method makes one clipboard call inside a Try whose filter runs
' modOTError.FilterNativeException with sNative. The handler runs only when that filter returns
' True; it then logs the exception with sNative appended to its stack trace and does not rethrow.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The first GUID is the class ID and the second the interface ID that COM clients bind to.
''' </summary>
<ComClass("6AD963DB-CBC9-4A4F-9220-72BDBA270E77", "719D9197-96EC-43EE-9919-512214022C28")> _
<Obsolete("Only to be used from VB6")> _
Public Class CClipBoard

    ''' <summary>
    ''' Saves the specified text to the clipboard. 
    ''' </summary>
    ''' <param name="sText">The text to be saved to the clipboard.</param>
    ''' <remarks></remarks>
    Public Sub SetText([sText] As String)

        Dim sNative As String = String.Empty

        Try
            System.Windows.Forms.Clipboard.SetText(sText, TextDataFormat.Text)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            ' Entering the Catch sets Err from ex, so Err.Number and Err.Description describe this
            ' exception, and the Sub then returns normally.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Sub

    ''' <summary>
    ''' Gets text from the clipboard.
    ''' </summary>
    ''' <returns>The text from the clipboard.</returns>
    ''' <remarks></remarks>
    Public Function GetText() As String

        Dim sNative As String = String.Empty

        Try
            ' Checking ContainsText first makes an empty or non-text clipboard yield an empty
            ' string instead of calling GetText.
            If System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Text) Then
                GetText = System.Windows.Forms.Clipboard.GetText(TextDataFormat.Text)
            Else
                Return ""
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            ' If the exception is caught, GetText was never assigned, so the caller receives
            ' Nothing rather than an empty string.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Function

    Public Sub SetCommaSeparatedValues(ByVal sText As String)

        Dim sNative As String = String.Empty

        Try
            System.Windows.Forms.Clipboard.SetText(sText, TextDataFormat.CommaSeparatedValue)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Sub

    Public Function GetCommaSeparatedValues() As String

        Dim sNative As String = String.Empty

        Try
            If System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.CommaSeparatedValue) Then
                GetCommaSeparatedValues = System.Windows.Forms.Clipboard.GetText(TextDataFormat.CommaSeparatedValue)
            Else
                Return ""
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            ' As in GetText, a caught exception leaves the result unassigned, so the caller
            ' receives Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Function

End Class
