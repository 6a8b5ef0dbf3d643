Option Strict Off
Option Explicit On

''' <summary>
''' The profile-string calls modGeneral and CFileDatabase make. On Windows they go to kernel32 (their Native*
''' declarations); where it is missing (Mono on Linux) OSUtility's CIni reads and writes the same INI files, with the
''' buffer results the callers rely on.
''' </summary>
Friend Module modProfileStrings

    Private ReadOnly mbNoKernel32 As Boolean = (Environment.OSVersion.Platform <> PlatformID.Win32NT)

    Private Declare Function NativeGPPS Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function NativeWPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sValue As String, ByVal sFileName As String) As Integer
    Private Declare Function NativeGPPI Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>A value (or, with no item, the section's key names, each ended by a null) into the buffer; returns its length.</summary>
    Friend Function GPPS(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeGPPS(sSection, sItem, sDefault, lpReturnedString, nSize, lpFileName)
        Dim sValue As String
        Dim nLength As Integer
        If sItem Is Nothing Then
            Dim oNames As SortedList = OSUtility.CIni.LoadSectionFromIni(lpFileName, sSection, "")
            sValue = ""
            If oNames IsNot Nothing Then
                For Each sName As String In oNames.Keys
                    sValue &= sName & ChrW(0)
                Next
            End If
            If sValue.Length > nSize - 2 Then sValue = sValue.Substring(0, Math.Max(nSize - 2, 0))
            nLength = sValue.Length
        Else
            sValue = OSUtility.CIni.LoadStringFromIni(lpFileName, sSection, sItem, If(sDefault, ""))
            If sValue.Length > nSize - 1 Then sValue = sValue.Substring(0, Math.Max(nSize - 1, 0))
            nLength = sValue.Length
        End If
        lpReturnedString = sValue & New String(ChrW(0), Math.Max(nSize - sValue.Length, 1))
        Return nLength
    End Function

    Friend Function WPPS(ByVal sSection As String, ByVal sItem As String, ByVal sValue As String, ByVal sFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeWPPS(sSection, sItem, sValue, sFileName)
        OSUtility.CIni.SaveStringToIni(sFileName, sSection, sItem, sValue)
        Return 1
    End Function

    ''' <summary>A zero value, the null pointer of the Windows call, removes the item.</summary>
    Friend Function WPPS(ByVal sSection As String, ByVal sItem As String, ByVal nValue As Integer, ByVal sFileName As String) As Integer
        Return WPPS(sSection, sItem, CStr(IIf(nValue = 0, Nothing, CStr(nValue))), sFileName)
    End Function

    Friend Function GPPI(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeGPPI(sSection, sItem, nDefault, lpFileName)
        Dim nValue As Integer
        If Integer.TryParse(OSUtility.CIni.LoadStringFromIni(lpFileName, sSection, sItem, nDefault.ToString()), nValue) Then Return nValue
        Return nDefault
    End Function

End Module
