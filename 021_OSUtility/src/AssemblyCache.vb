' Declares the interop needed to walk the global assembly cache through fusion.dll.
' Controllers.GetEnumerator calls CreateAssemblyEnum, which hands back an IAssemblyEnum. Each
' GetNextAssembly call then yields one IAssemblyName, whose name or display name is read into a
' StringBuilder sized by the caller. Every interface method returns its HRESULT as the Integer
' result, so callers test those values themselves instead of catching exceptions.
Imports System.Runtime.InteropServices
Imports System.Text

' The Fusion assembly-cache API (fusion.dll) as IsAssemblyInGAC uses it: the enumerator over the
' global assembly cache and the name objects it returns. Fusion exists only on Windows .NET.
Namespace AssemblyCache

    ''' <summary>
    ''' Bit values meant to be combined with Or; the set passed to GetEnumerator picks which cache
    ''' is listed.
    ''' </summary>
    <Flags()> _
    Public Enum CacheFlags
        ASM_CACHE_ZAP = &H1
        ASM_CACHE_GAC = &H2
        ASM_CACHE_DOWNLOAD = &H4
    End Enum

    ''' <summary>
    ''' With InterfaceIsIUnknown these methods bind by their position in the native method table, so
    ''' they must stay in the declared order. Removing or moving one, even an unused slot such as
    ''' Finalize, shifts every call after it.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("CD193BC0-B4BC-11d2-9833-00C04FC31D2E")> _
    Public Interface IAssemblyName
        <PreserveSig()> Function SetProperty(ByVal PropertyId As UInteger, ByVal pvProperty As IntPtr, ByVal cbProperty As UInteger) As Integer
        <PreserveSig()> Function GetProperty(ByVal PropertyId As UInteger, ByVal pvProperty As IntPtr, ByRef pcbProperty As UInteger) As Integer
        <PreserveSig()> Function Finalize() As Integer
        ''' <summary>
        ''' The ByRef count carries the buffer size in and a length back out.
        ''' </summary>
        <PreserveSig()> Function GetDisplayName(<MarshalAs(UnmanagedType.LPWStr)> ByVal szDisplayName As StringBuilder, ByRef pccDisplayName As UInteger, ByVal dwDisplayFlags As UInteger) As Integer
        <PreserveSig()> Function Reserved(ByRef refIID As Guid, ByVal pUnkReserved1 As IntPtr, ByVal pUnkReserved2 As IntPtr, ByVal szReserved As String, ByVal llReserved As Long, ByVal pvReserved As IntPtr, ByVal cbReserved As UInteger, ByRef ppReserved As IntPtr) As Integer
        <PreserveSig()> Function GetName(ByRef lpcwBuffer As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal pwzName As StringBuilder) As Integer
        <PreserveSig()> Function GetVersion(ByRef pdwVersionHi As UInteger, ByRef pdwVersionLow As UInteger) As Integer
        <PreserveSig()> Function IsEqual(ByVal pName As IAssemblyName, ByVal dwCmpFlags As UInteger) As Integer
        <PreserveSig()> Function Clone(ByRef pName As IAssemblyName) As Integer
    End Interface

    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("21B8916C-F28E-11D2-A473-00C04F8EF448")> _
    Public Interface IAssemblyEnum
        ''' <summary>
        ''' Check the Integer result before using ppName.
        ''' </summary>
        <PreserveSig()> Function GetNextAssembly(ByVal pvReserved As IntPtr, ByRef ppName As IAssemblyName, ByVal dwFlags As UInteger) As Integer
        <PreserveSig()> Function Reset() As Integer
        <PreserveSig()> Function Clone(ByRef ppEnum As IAssemblyEnum) As Integer
    End Interface

    Public Class Controllers
        <DllImport("fusion.dll", EntryPoint:="CreateAssemblyEnum")> _
        Public Shared Function GetEnumerator(ByRef pEnum As IAssemblyEnum, ByVal pUnkReserved As IntPtr, ByVal pName As IntPtr, ByVal dwFlags As CacheFlags, ByVal pvReserved As IntPtr) As Integer
        End Function
    End Class

End Namespace
