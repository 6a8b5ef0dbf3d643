Option Strict On
Option Explicit On

Imports EldeLin

Public Class CWindowsOSInfo
    ' Windows OS enumeration
    ' NOTE: These enum values should not be changed, they 
    '       were purposefully set to have the values that are 
    '       described.
    <Runtime.InteropServices.Guid("7FC0963E-C6E4-4B6F-BD6A-844BF489F58E")> Public Enum enuOSVersion
        ''' <summary>
        ''' 0 is also the default of an unset enuOSVersion field, so it doubles as "not determined".
        ''' GetOSVersion starts from it and keeps it when detection fails.
        ''' </summary>
        enuOSVersionError = 0
        enuOSVersionWin95 = 1
        enuOSVersionWin98 = 2
        enuOSVersionWinMe = 3
        enuOSVersionWinNT351 = 4
        enuOSVersionWinNT40 = 5
        enuOSVersionWin2000 = 6
        enuOSVersionWin2000AdvancedServer = 7
        enuOSVersionWin2003Server = 8   ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/mspname_2c1w.asp
        enuOSVersionWinXP = 9
        enuOSVersionWinXP64 = 10 ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/mspnmae_5k1l.asp
        enuOSVersionWinLonghorn = 11
        enuOSVersionWinVista = 12
        ''' <summary>
        ''' NTx and 9x are catch-alls, and GetOSVersionName prints the raw platform, major and minor
        ''' numbers for them.
        ''' </summary>
        enuOSVersionWinNTx = 13
        enuOSVersionWin9x = 14
        enuOSVersionWin32s = 15
    End Enum

    ' Windows OS version
    ' NOTE: This information is obtained from
    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/mspname_3baz.asp
    ' WinNT, 2000
    '    WinNT = 2; Win2000 = 2, 5, 0, 2195
    '    WinNT = 2; WinXP = 2, 5, 1, 2600
    '    WinNT = 2; Win2003 Server = 2, 5, 2, 3790
    ' Win95
    ' Win98
    '    Win9x = 1; Win98 = 1, x, 410, nnnn.2222A
    ' WinMe
    '    Win9x = 1; WinMe = 1, ?, ?, ?
    Private Structure OSVERSIONINFO
        ''' <summary>
        ''' Fields are laid out sequentially, so their order and sizes must match the Win32
        ''' structure exactly. With the ANSI default the string takes 128 bytes, making this 148
        ''' bytes in all.
        ''' </summary>
        Dim dwOSVersionInfoSize As Integer  ' size of this structure
        Dim dwMajorVersion As Integer       ' main version number
        Dim dwMinorVersion As Integer       ' minor version number
        Dim dwBuildNumber As Integer        ' build number
        Dim dwPlatformId As Integer         ' operating system id
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> _
        Dim szCSDVersion As String      ' miscellaneous info
    End Structure
    'Extends the OSVERSIONINFO record to also include the product type
    Private Structure OSVERSIONINFOEX
        Dim dwOSVersionInfoSize As Integer  ' size of this structure
        Dim dwMajorVersion As Integer       ' main version number
        Dim dwMinorVersion As Integer       ' minor version number
        Dim dwBuildNumber As Integer        ' build number
        Dim dwPlatformId As Integer         ' operating system id
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> _
        Dim szCSDVersion As String      ' miscellaneous info
        Dim wServicePackMajor As Short  ' major version number of the latest service pack
        Dim wServicePackMinor As Short  ' minor version number of the latest service pack
        Dim wSuiteMask As Short         ' the bit mask indicating which product suits are available on the system
        ''' <summary>
        ''' A one-byte field as in Win32. Widening it would move wReserved and change the total size
        ''' passed to GetVersionEx.
        ''' </summary>
        Dim wProductType As Byte      ' any additional information about the system
        Dim wReserved As Byte         ' reserved for future use (currently set to 0)
    End Structure
    'Additional product info
    Private Enum enuOSProductType
        enuUnknown = 0
        enuWorkStation = 1         ' The OS is a workstation
        enuDomainController = 2    ' The OS is a domain controller
        enuServer = 3              ' The OS is a server
    End Enum

    ''' <summary>
    ''' No CharSet is given, so ANSI marshaling applies: the ANSI export is bound and szCSDVersion
    ''' holds 128 single-byte chars. A nonzero result means success. ByRef copies the structure in
    ''' and back out.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.Dll", EntryPoint:="GetVersionEx")> _
    Private Shared Function GetVersionEx(ByRef oVersionInfo As OSVERSIONINFOEX) As Int16
    End Function

    Private msDescription As String
    Public ReadOnly Property Description() As String
        Get
            Const THIS_METHOD As String = "CWindowsOSInfo.Description"
            Dim sNativeExceptionInfoStack As String = String.Empty
            ' If the filter accepts and logs an exception, execution falls out of the Get and
            ' Nothing is returned. The numeric getters below return 0 the same way.
            Try
                Return msDescription
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
            End Try
        End Get
    End Property
    '
    Private mnOSVersion As enuOSVersion
    Public ReadOnly Property ServicePack() As String
        Get
            Const THIS_METHOD As String = "CWindowsOSInfo.Description"
            Dim sNativeExceptionInfoStack As String = String.Empty
            Try
                Return msServicePack
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
            End Try
        End Get
    End Property
    Private mnPlatformID As Integer
    Private mnMajorVersion As Integer
    Public ReadOnly Property MajorVersion() As Integer
        Get
            Const THIS_METHOD As String = "CWindowsOSInfo.MajorVersion"
            Dim sNativeExceptionInfoStack As String = String.Empty
            Try
                Return mnMajorVersion
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
            End Try
        End Get
    End Property
    Private mnMinorVersion As Integer
    '
    Public ReadOnly Property MinorVersion() As Integer
        Get
            Const THIS_METHOD As String = "CWindowsOSInfo.MinorVersion"
            Dim sNativeExceptionInfoStack As String = String.Empty
            Try
                Return mnMinorVersion
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
            End Try
        End Get
    End Property
    Private mnBuildNumber As Integer
    Private mnSuiteMask As Short            'what servers, nt workstation, etc...
    Private mnProductType As enuOSProductType 'workstation, server, domain controller
    Private msServicePack As String
    '
    Public ReadOnly Property OSVersion() As enuOSVersion
        Get
            Const THIS_METHOD As String = "CWindowsOSInfo.OSVersion"
            Dim sNativeExceptionInfoStack As String = String.Empty
            Try
                Return mnOSVersion
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfoStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfoStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the OS name for Windows
    ''' </summary>
    ''' <param name="nOSVersion">The enumerated OS version. enuOSVersionError will return detailed OS info instead of friendly name</param>
    ''' <param name="nPlatformID">Highest byte of the build number, for enuOSVersionError</param>
    ''' <param name="nMajorVersion">Minor byte of the build number, for enuOSVersionError</param>
    ''' <param name="nMinorVersion">Lowest two bytes of the build number, for enuOSVersionError</param>
    ''' <param name="nBuildNumber">Build number, for enuOSVersionError</param>
    ''' <param name="nSuiteMask">mask indicating which product suite is available, for Win XP</param>
    ''' <param name="nProductType">Codes further identifying the OS version, for Win XP</param>
    ''' <param name="sServicePack">Name of the service pack installed, for enuOSVersionError</param>
    ''' <remarks></remarks>
    Private Function GetOSVersionName(ByVal nOSVersion As enuOSVersion, _
         ByVal nPlatformID As Integer, _
         ByVal nMajorVersion As Integer, _
         ByVal nMinorVersion As Integer, _
         ByVal nBuildNumber As Integer, _
         ByVal nSuiteMask As Short, _
         ByVal nProductType As enuOSProductType, _
         ByVal sServicePack As String) As String
        'This method returns the OS name and some other codes identifying the OS, as follows:
        ' || Win   ||ME- ||      ||         ||
        ' || Build ||Joint||Platf.||Major ||Minor ||
        ' || 95    || 070 || 1    || 4     || 0     ||
        ' || 98    || x?? || 1    || 4     || 10    ||
        ' || NT3.51|| 4z   || 2    || 3     || 51    ||
        ' || NT4.0 || 5z   || 2    || 4     || 0     ||
        ' || 2000  || 5z   || 2    || 5     || 0     ||
        ' || XP    || 5z   || 2    || 5     || 1     ||
        ' || 2003  || 5z   || 2    || 5     || 2     || -> Applies to both Server\Domain Server editions, to differentiate use the product type\suite bitmask
        ' || Longh.|| 6?? || 2    || 6     || 0     ||
        Const THIS_METHOD As String = "CWindowsOSInfo.GetOSVersionName"

        ' For enuOSVersionWinXP, mask &H100, "Service Pack 3" and build 2600, the result is
        ' "Windows XP Professional, Service Pack 3 (2600)".
        Select Case nOSVersion
            Case enuOSVersion.enuOSVersionWin95 : GetOSVersionName = "Windows 95"
            Case enuOSVersion.enuOSVersionWin98 : GetOSVersionName = "Windows 98"
            Case enuOSVersion.enuOSVersionWinMe : GetOSVersionName = "Windows ME"
            Case enuOSVersion.enuOSVersionWinNT351 : GetOSVersionName = "Windows NT 3.51"
            Case enuOSVersion.enuOSVersionWinNT40 : GetOSVersionName = "Windows NT 4.0"
            Case enuOSVersion.enuOSVersionWin32s : GetOSVersionName = "Win32s"
            Case enuOSVersion.enuOSVersionWin2000 : GetOSVersionName = "Windows 2000"
            Case enuOSVersion.enuOSVersionWin2000AdvancedServer : GetOSVersionName = "Windows 2000 Advanced Server"
            Case enuOSVersion.enuOSVersionWin2003Server : GetOSVersionName = "Windows 2003 Server"
            ' Only the &H200 bit is tested, so any mask with it set gives Home. Any other value
            ' gives Professional. IIf returns Object,
            ' hence the CStr under Option Strict.
            Case enuOSVersion.enuOSVersionWinXP : GetOSVersionName = "Windows XP " & CStr(IIf((nSuiteMask And &H200) <> 0, "Home", "Professional")) '&H100=Professional, &H200=Home
            Case enuOSVersion.enuOSVersionWinXP64 : GetOSVersionName = "Windows XP Professional x64-bit"
            Case enuOSVersion.enuOSVersionWinLonghorn : GetOSVersionName = "Windows Server Longhorn"
            Case enuOSVersion.enuOSVersionWinVista : GetOSVersionName = "Windows Vista"
            Case enuOSVersion.enuOSVersionWinNTx : GetOSVersionName = "Windows NTx (" & Format(nPlatformID) & "; " & Format(nMajorVersion) & ", " & Format(nMinorVersion) & ")"
            Case enuOSVersion.enuOSVersionWin9x : GetOSVersionName = "Windows 9x (" & Format(nPlatformID) & "; " & Format(nMajorVersion) & ", " & Format(nMinorVersion) & ")"
            ' Error and out-of-range enum values both show the raw numbers; only the trailing
            ' "(unknown enum)" tells them apart.
            Case enuOSVersion.enuOSVersionError : GetOSVersionName = "Unknown OS: (" & Format(nPlatformID) & "; " & Format(nMajorVersion) & ", " & Format(nMinorVersion) & ")"
            Case Else : GetOSVersionName = "Unknown OS: (" & Format(nPlatformID) & "; " & Format(nMajorVersion) & ", " & Format(nMinorVersion) & ") (unknown enum)"
        End Select

        ' sServicePack must not be Nothing. No handler surrounds this Length call, so the
        ' exception would reach the caller.
        If (sServicePack.Length > 0) Then
            GetOSVersionName = GetOSVersionName & ", " & sServicePack
        End If
        ' Add buildnumber
        GetOSVersionName = GetOSVersionName & " (" & Format(nBuildNumber) & ")"
    End Function

    ''' <summary>
    ''' This method populates the OS version information and returns the OS version code. It will return 
    ''' enuOSVersionError if an error occurs while trying to determine the code. While the OS will be known, 
    ''' some information is still not certain for XP and for version higher than 6.x. For those OS, the caller
    ''' should use the codes output argument to determine detailed OS version.
    ''' nPlatformID:nMajorVersion:nMinorVersion will be used to calculated all codes.
    ''' </summary>
    ''' <param name="nPlatformID">Output argument: Highest byte of the build number</param>
    ''' <param name="nMajorVersion">Output argument: Minor byte of the build number</param>
    ''' <param name="nMinorVersion">Output argument: Lowest two bytes of the build number</param>
    ''' <param name="nBuildNumber">Output argument: Build number</param>
    ''' <param name="nSuiteMask">Output argument: mask indicating which product suite is available, for Win XP</param>
    ''' <param name="nProductType">Output argument: codes further identifying the OS version, for Win XP</param>
    ''' <param name="sServicePack">Output argument: Name of the service pack installed, for enuOSVersionError</param>
    ''' <remarks></remarks>
    Private Function GetOSVersion(ByRef nPlatformID As Integer, _
                       ByRef nMajorVersion As Integer, _
                       ByRef nMinorVersion As Integer, _
                       ByRef nBuildNumber As Integer, _
                       ByRef nSuiteMask As Short, _
                       ByRef nProductType As enuOSProductType, _
                       ByRef sServicePack As String) As enuOSVersion
        Dim bIsExtended As Boolean
        Dim uOSInfoEx As OSVERSIONINFOEX
        Dim uOSInfo As OSVERSIONINFO
        Const THIS_METHOD As String = "CWindowsOSInfo.GetOSVersion"

        uOSInfoEx = New OSVERSIONINFOEX
        uOSInfo = New OSVERSIONINFO
        GetOSVersion = enuOSVersion.enuOSVersionError


        ' Try the extended version first
        uOSInfoEx.dwOSVersionInfoSize = Runtime.InteropServices.Marshal.SizeOf(uOSInfoEx)
        If (GetVersionEx(uOSInfoEx) = 0) Then
            ' This did not work, we do not have winXP SP2
            ' Try again with the regular structure size
            uOSInfoEx.dwOSVersionInfoSize = Runtime.InteropServices.Marshal.SizeOf(uOSInfo)
            If (GetVersionEx(uOSInfoEx) = 0) Then
                ' Exits with the enuOSVersionError default and leaves every ByRef output as the
                ' caller passed it.
                Exit Function
            End If
        Else
            ' Flag as extended
            bIsExtended = True
        End If
        ' Get values version values
        nMajorVersion = uOSInfoEx.dwMajorVersion
        nMinorVersion = uOSInfoEx.dwMinorVersion
        ' On the 9x platform the high word holds the major and minor version, so only the low word
        ' is kept. For example, 0x040A08AE gives 2222.
        nBuildNumber = (uOSInfoEx.dwBuildNumber And &HFFFF)

        ' get the service pack string
        sServicePack = uOSInfoEx.szCSDVersion

        ' Determine possible additional branches
        If bIsExtended Then
            ' Short is signed, so a suite mask with bit &H8000 set reads as negative.
            nSuiteMask = uOSInfoEx.wSuiteMask
            ' Product type bytes outside 1 to 3 map to enuUnknown.
            Select Case uOSInfoEx.wProductType
                Case 1
                    nProductType = enuOSProductType.enuWorkStation

                Case 2
                    nProductType = enuOSProductType.enuDomainController

                Case 3
                    nProductType = enuOSProductType.enuServer

                Case Else
                    nProductType = enuOSProductType.enuUnknown
            End Select
        Else
            'not an extended winxp
            nSuiteMask = 0
            nProductType = enuOSProductType.enuUnknown
        End If
        ' Platform IDs 0 and 2 share this branch. Any other platform ID keeps the
        ' enuOSVersionError default.
        Select Case uOSInfoEx.dwPlatformId
            Case 0, 2 ' or VER_PLATFORM_WIN32_NT or Case "is = 2"
                Select Case nMajorVersion
                    Case 3
                        GetOSVersion = enuOSVersion.enuOSVersionWinNT351
                    Case 4
                        GetOSVersion = enuOSVersion.enuOSVersionWinNT40
                        ' Win2000?
                    Case 5
                        Select Case nMinorVersion
                            ' These tests read wProductType directly, not nProductType. After the
                            ' plain-size fallback it is 0, which takes the non-workstation branch.
                            Case 0 : If uOSInfoEx.wProductType = 1 Then GetOSVersion = enuOSVersion.enuOSVersionWin2000 Else GetOSVersion = enuOSVersion.enuOSVersionWin2000AdvancedServer
                            Case 1 : GetOSVersion = enuOSVersion.enuOSVersionWinXP
                            ' 5.2 with product type 1 is reported as XP x64. Every other product
                            ' type, including domain controller, is reported as Server 2003.
                            Case 2 : If uOSInfoEx.wProductType = 1 Then GetOSVersion = enuOSVersion.enuOSVersionWinXP64 Else GetOSVersion = enuOSVersion.enuOSVersionWin2003Server
                            Case Else : GetOSVersion = enuOSVersion.enuOSVersionWinNTx
                        End Select
                    Case 6
                        ' Only minor version 0 is mapped to a named version; 6.1 and higher
                        ' are reported as enuOSVersionWinNTx.
                        Select Case nMinorVersion
                            Case 0
                                Select Case uOSInfoEx.wProductType
                                    Case 1 : GetOSVersion = enuOSVersion.enuOSVersionWinVista
                                    Case Else : GetOSVersion = enuOSVersion.enuOSVersionWinLonghorn
                                End Select
                            Case Else : GetOSVersion = enuOSVersion.enuOSVersionWinNTx
                        End Select
                    ' Major versions below 3 or above 6 land here.
                    Case Else : GetOSVersion = enuOSVersion.enuOSVersionWinNTx
                End Select
            Case 1 'or VER_PLATFORM_WIN32_WINDOWS or Case "is = 1" -> 9x
                ' For example, 4.3 and 4.50 match none of these tests and become
                ' enuOSVersionWin9x. Any major of 4 or less with minor 0 counts as Windows 95.
                If nMajorVersion <= 4 And nMinorVersion <= 0 Then
                    GetOSVersion = enuOSVersion.enuOSVersionWin95
                ElseIf nMajorVersion = 4 And (nMinorVersion = 10) Then
                    GetOSVersion = enuOSVersion.enuOSVersionWin98
                ElseIf (nMajorVersion = 4 And nMinorVersion >= 90) Or nMajorVersion > 4 Then
                    GetOSVersion = enuOSVersion.enuOSVersionWinMe
                Else
                    GetOSVersion = enuOSVersion.enuOSVersionWin9x
                End If
        End Select
    End Function

End Class
