' Downloads a remote ini file through CINet and replaces a local copy with it, and opens URLs with
' the shell's default handler via ShellExecute. GetWebINIFile keeps Static flags for each
' instance. On one CWebUtility object it therefore succeeds at most once and makes further
' attempts only when bRetry asks for them. Exceptions accepted by FilterNativeException are
' logged, not rethrown.
Option Strict On
Option Explicit On

Imports System.IO
Imports EldeLin

Public Class CWebUtility
    Private Const TIME_OUT As Integer = 30
    ''' <summary>
    ''' The Ansi declaration binds ShellExecuteA, so the strings are marshaled as ANSI text.
    ''' </summary>
    Public Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Public Sub GetWebINIFile(ByVal sWebIniFile As String, ByVal sUrlConnect As String, ByVal sUrlWebIni As String, ByVal bRetry As Boolean)
        Const THIS_METHOD As String = "CWebUtility.GetWebINIFile"
        ' Static locals in an instance method live per object. Once m_bGotWebIni is True, later
        ' calls on the same instance return at once, even with bRetry True.
        Static m_bGotWebIni As Boolean
        Static m_bTriedToConnect As Boolean

        Dim sNativeExceptionInfoStack As String = String.Empty
        Try
            If m_bGotWebIni Then Exit Sub
            ' After any attempt, successful or not, a call with bRetry False does nothing. The
            ' flag is set before the first read, so an exception during the read still counts as
            ' an attempt.
            If (m_bTriedToConnect And Not bRetry) Then Exit Sub
            Dim oINet As New CINet(TIME_OUT, False)
            Dim sResult As String
            Dim bHadError As Boolean
            Dim bConnected As Boolean

            ' Try connecting
            m_bTriedToConnect = True
            ' Connected only if the first URL returns a non-empty body and bHadError is False
            ' after ReadURL.
            bConnected = ((Len(oINet.ReadURL(sUrlConnect, bHadError)) > 0) And (Not bHadError))

            ' Try GETting web.ini
            sResult = oINet.ReadURL(sUrlWebIni, bHadError)
            ' The ini body must also be longer than 10 characters with no error. A 10-character
            ' reply leaves bConnected False, and nothing is written.
            bConnected = (bConnected And (Len(sResult) > 10) And (Not bHadError))
            oINet.Dispose()
            ' Force a save if we connected AND we got our web.ini
            If (bConnected) Then
                ' Case-insensitive check for a marker string. A reply without it is discarded, and
                ' m_bGotWebIni stays False, so a later retry can try again.
                If InStr(1, sResult, "DalrizaHome", vbTextCompare) <> 0 Then
                    ' Write the web.ini we just grabbed
                    Dim sTempFile As String = sWebIniFile & ".tmp"
                    Dim oFile As StreamWriter
                    oFile = File.CreateText(sTempFile)
                    Try
                        oFile.Write(sResult)
                    Finally
                        oFile.Close()
                    End Try
                    oFile = Nothing
                    Try
                        ' Clears attributes such as read-only so the delete below can succeed. Any
                        ' failure here, for example when no file exists yet, is ignored.
                        SetAttr(sWebIniFile, vbNormal)
                    Catch ex As Exception
                    End Try
                    Dim FileInfo1 As FileInfo

                    FileInfo1 = New FileInfo(sWebIniFile)
                    If FileInfo1.Exists Then
                        FileInfo1.Delete()
                    End If
                    ' File.Move throws if the target exists, hence the delete first. The success
                    ' flag is set only after the move completes.
                    File.Move(sTempFile, sWebIniFile)
                    m_bGotWebIni = True
                End If
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' The page is appended by plain concatenation, so the ini value must already end with any
    ''' needed separator. For example, a base of "x/" plus the page "a.htm" gives "x/a.htm".
    ''' </summary>
    Public Shared Sub JumpToWeb(ByVal sPage As String, ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String)
        Const THIS_METHOD As String = "CWebUtility.JumpToWeb"

        Dim sNativeExceptionInfoStack As String = String.Empty
        Try
            ' Get the URL to load from our INI file
            Dim sURL As String = CIni.LoadStringFromIni(sPath, sSection, sItem, sDefault)
            Const SW_SHOWNORMAL As Integer = 1
            ' Add the page they want
            sURL = sURL & sPage
            ' Start Web page
            ShellExecute(0, vbNullString, sURL, vbNullString, vbNullString, SW_SHOWNORMAL)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
        End Try
    End Sub

    ' this method can be made public because the client can no longer choose the target URL
    ' however, we should only allow fixed URLs initialized in the code
    Public Shared Sub JumpToWeb(ByVal sURL As String)
        Const THIS_METHOD As String = "CWebUtility.JumpToWeb"
        Dim sNativeExceptionInfoStack As String = String.Empty
        Try
            ' SW_SHOWNORMAL (1) together with a null verb makes ShellExecute run the default
            ' action for sURL.
            Const SW_SHOWNORMAL As Integer = 1
            ' Start target URL
            ShellExecute(0, vbNullString, sURL, vbNullString, vbNullString, SW_SHOWNORMAL)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
        End Try
    End Sub

End Class
