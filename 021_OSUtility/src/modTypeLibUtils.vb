' Finds the classes in a component file that implement given COM interfaces or derive from a base
' type, and creates or checks such objects through the registry. GetObjectsByInterface chooses a
' path. The TLI-based COM path reads the type library and maps each matching coclass to a ProgID
' through HKEY_CLASSES_ROOT. The .NET path first checks the assembly's referenced versions against
' the binding redirect in the executable's .config file, then inspects types by reflection and by
' their COM type info. Interface matches on both paths are confirmed by CheckRegistryProgId, and
' results return through a ByRef array with a Short count.
Option Strict On
Option Explicit On
Option Compare Binary
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Xml
Imports EldeLin

Public Module modTypeLibUtils

''' <summary>
''' Maps a ProgID to its CLSID by reading the default value of
''' HKEY_CLASSES_ROOT\&lt;ProgID&gt;\Clsid. It returns True and sets tGUID only when the key exists
''' and holds a non-empty value that parses as a GUID. On every early exit tGUID keeps whatever the
''' caller passed in.
''' </summary>
Public Function GetCLSID(ByVal sProgID As String, ByRef tGUID As Guid) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Dim hKey As RegistryKey
        Dim hSubKey As RegistryKey
        Dim vClsid As Object
        Dim sGUID As String
        
        hKey = Registry.ClassesRoot
        
        ' The key is opened read-only, and both spellings are tried before giving up.
        hSubKey = hKey.OpenSubKey(sProgID & "\Clsid", False)
        If hSubKey Is Nothing Then
            'Try "\CLSID"
            hSubKey = hKey.OpenSubKey(sProgID & "\CLSID", False)
        End If
        If hSubKey Is Nothing Then GetCLSID = False: Exit Function
        
        ' The "" default makes a missing default value come back as an empty string, which the
        ' length check below rejects.
        vClsid = hSubKey.GetValue("", "")
        If vClsid Is Nothing Then GetCLSID = False: Exit Function
        
        sGUID = CStr(vClsid)
        If sGUID.Length = 0 Then GetCLSID = False: Exit Function
        
        hKey = Nothing
        
        ' The Guid constructor accepts the braced form stored in the registry. A malformed string
        ' throws and ends in the handler below, so the result stays False.
        tGUID = New Guid(sGUID)
        
        GetCLSID = True
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        ' This handler is reached only when FilterNativeException accepts the exception and fills
        ' sNativeInfo; any other exception propagates to the caller. After logging, the function
        ' returns its default value, False here, and every public function in this module follows
        ' the same pattern.
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Reverse lookup that reads the default value of HKEY_CLASSES_ROOT\CLSID\{guid}\ProgId into
''' sProgID. It returns True only for a non-empty value.
''' </summary>
Public Function GetProgId(ByRef tGUID As Guid, ByRef sProgID As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Dim hKey As RegistryKey
        Dim hSubKey As RegistryKey
        
        hKey = Registry.ClassesRoot
        tGUID.ToString()
        ' Guid.ToString gives the bare hyphenated form, so braces are added to match how CLSID
        ' subkeys are named.
        hSubKey = hKey.OpenSubKey("CLSID\{" & tGUID.ToString & "}\ProgId")
        ' sProgID is assigned before the check, so the caller sees the empty string even when
        ' False is returned.
        sProgID = CStr(hSubKey.GetValue("", ""))
        
        If sProgID.Length = 0 Then
            Log("GetProgId: CLSID Value not set (empty) in registry." & vbCrLf & _
                                    vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper() & "}}")
            GetProgId = False: Exit Function
        End If
        
        GetProgId = True
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

'-----------------------------------------------------------------------------------------------------
' Type:       Function
' Name:     SafeCreateObject
' Purpose:  Safely logs and handles an error if class is not registered.
'Arguments: Prog ID of object to create.
'Returns:   Object, if registered, or Nothing.
'-----------------------------------------------------------------------------------------------------
Public Function SafeCreateObject(ByVal sProgID As String) As Object
Dim sNativeInfo As String = String.Empty
Dim oCreateObject As Object
Dim tGUID As Guid
    
    Try
        ' Starts as Nothing, so both the unregistered path and the failed-creation path return
        ' Nothing.
        oCreateObject = Nothing
        
        ' Check if the object exists in registry
        If GetCLSID(sProgID, tGUID) Then
            Try
                ' Any creation error is cleared and logged rather than raised, so callers only
                ' need to test the result for Nothing.
                oCreateObject = CreateObject(sProgID)
            Catch ex As Exception
                Err.Clear()
                Log("SafeCreateObject; Error while creating object: '" & sProgID & "'")
            End Try
        End If
        SafeCreateObject = oCreateObject
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Same contract as SafeCreateObject, but binds through GetObject with a path and a ProgID. It
''' returns Nothing when the ProgID has no CLSID or when binding fails.
''' </summary>
Public Function SafeGetObject(ByVal sPath As String, ByVal sProgID As String) As Object
Dim sNativeInfo As String = String.Empty
Dim oGetObject As Object
Dim tGUID As Guid
    
    Try
        oGetObject = Nothing
        
        ' Check if the object exists in registry
        If GetCLSID(sProgID, tGUID) Then
            Try
                oGetObject = GetObject(sPath, sProgID)
            Catch ex As Exception
                ' Err.Clear resets the VB Err object, so the swallowed failure does not show up in
                ' later Err.Number reads by the caller.
                Err.Clear()
                Log("SafeGetObject; Error while creating object: '" & sPath & "' ; '" & sProgID & "'")
                    
            End Try
        End If
        SafeGetObject = oGetObject
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Single-interface convenience overload. It wraps the GUID string in a one-element array, so the
''' same all-interfaces-required matching applies.
''' </summary>
Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, _
    ByVal sCOMPrefix As String, ByVal oBaseType As Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, _
    ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        GetObjectsByInterface = GetObjectsByInterface(sObjectsFile, New String() {sInterfaceGUID}, sCOMPrefix, oBaseType, bCheckRegistrationLocation, bDotNet, asProgIDs, nCount)
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Chooses between the COM and .NET discovery paths. With bDotNet set, a file that loads as an
''' assembly goes straight to the .NET path. Otherwise a type library that is both readable and
''' registered takes the COM path, and only after that is the .NET path tried as a fallback.
''' </summary>
Public Function GetObjectsByInterface(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, _
    ByVal sCOMPrefix As String, ByVal oBaseType As Type, ByVal bCheckRegistrationLocation As Boolean, ByVal bDotNet As Boolean, _
    ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Try
            'first try to create the object if we have a dot net flag try first if it is .net then com
            If bDotNet Then
                ' IsValidTypeLibNET loads the assembly into the process as a side effect, and the
                ' .NET path then loads it again from the same path.
                If IsValidTypeLibNET(sObjectsFile) Then
                    GetObjectsByInterface = GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
                    Exit Function
                End If
            End If
            
            If IsValidTypeLibCOM(sObjectsFile) Then
                GetObjectsByInterface = GetObjectsByInterfaceCOM(sObjectsFile, asInterfaceGUID, sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
            ElseIf IsValidTypeLibNET(sObjectsFile) Then
                GetObjectsByInterface = GetObjectsByInterfaceNET(sObjectsFile, asInterfaceGUID, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
            Else
                ' Reached when neither check passed: the file is not a registered type library and
                ' not a loadable assembly.
                Log("GetObjectsByInterface: Type library invalid or not registered - " & sObjectsFile)
                GetObjectsByInterface = False
            End If
        Catch ex As Exception
            ' Logs the file name and rethrows, so the failure still reaches the filtered handler
            ' below or the caller.
            Log("{0}: GetObjectsByInterface failed - {1}", sObjectsFile, ex.Message)
            Throw ex
        End Try
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' True only when TLI can read the type library from the file and a library with the same GUID,
''' major and minor version and LCID is registered. A failure in either step yields False rather
''' than an exception.
''' </summary>
Public Function IsValidTypeLibCOM(ByVal sTypeLibFile As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Dim tlApp As New TLI.TLIApplication
        Dim oTlInfo As TLI.TypeLibInfo, oTlInfoReg As TLI.TypeLibInfo
        
        Try
            oTlInfo = tlApp.TypeLibInfoFromFile(sTypeLibFile)
            
            ' This registry lookup is what makes a readable but unregistered library count as
            ' invalid; its result is used only to signal success.
            oTlInfoReg = tlApp.TypeLibInfoFromRegistry(oTlInfo.GUID, oTlInfo.MajorVersion, oTlInfo.MinorVersion, oTlInfo.LCID)
            IsValidTypeLibCOM = True
        Catch ex As Exception
            IsValidTypeLibCOM = False
        End Try

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' True when Assembly.LoadFrom succeeds; a native DLL or type library without an assembly manifest
''' fails to load and gives False. The loaded assembly stays in the application domain afterwards.
''' </summary>
Public Function IsValidTypeLibNET(ByVal sTypeLibFile As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Dim asm As [Assembly]
        
        Try
            asm = System.Reflection.Assembly.LoadFrom(sTypeLibFile)
            IsValidTypeLibNET = True
        Catch ex As Exception
            IsValidTypeLibNET = False
        End Try
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Confirms that a ProgID leads, through HKEY_CLASSES_ROOT, to a CLSID that has an InprocServer32
''' key and equals tGUID. Only in-process registrations pass. tGUID is used for the comparison and
''' the log messages and is never changed.
''' </summary>
Public Function CheckRegistryProgId(ByVal sProgID As String, ByRef tGUID As Guid) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Dim hKey As RegistryKey
        Dim hSubKey As RegistryKey
        Dim tGUIDReg As Guid
        Dim sName As String
        Dim sFile As String

        hKey = Registry.ClassesRoot
        hSubKey = hKey.OpenSubKey(sProgID & "\CLSID")
        If hSubKey Is Nothing Then
            Log("CheckRegistryProgId: Failed to open CLSID subkey." & vbCrLf & _
                                    vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper() & "}}")
            CheckRegistryProgId = False: Exit Function
        End If

        ' CStr of a missing value yields an empty string, which the length test below catches.
        sName = CStr(hSubKey.GetValue(""))
        hSubKey.Close()
        If Len(sName) = 0 Then
            Log("CheckRegistryProgId: CLSID value not set (empty) in registry." & vbCrLf & _
                                    vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper() & "}}")
            CheckRegistryProgId = False: Exit Function
        End If

        ' The CLSID text read from the ProgID is used verbatim as the subkey name, so it must
        ' carry the braces exactly as registered.
        hSubKey = hKey.OpenSubKey("CLSID\" & sName & "\InprocServer32")
        If hSubKey Is Nothing Then
            Log("CheckRegistryProgId: Failed to open InprocServer32 subkey." & vbCrLf & _
                                    vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper() & "}}")
            CheckRegistryProgId = False: Exit Function
        End If

        sFile = CStr(hSubKey.GetValue(""))
        hSubKey.Close()
        ' Only the file name is kept, so a VB6DEBUG.DLL in any folder matches below.
        sFile = System.IO.Path.GetFileName(sFile)
        hKey = Nothing

        ' The comparison is case-insensitive. When the in-process server is this debug host, the
        ' class is accepted without comparing GUIDs.
        If StrComp(sFile, "VB6DEBUG.DLL", vbTextCompare) = 0 Then
            Log("CheckRegistryProgId: Detected DLL running in VB6 debug mode." & vbCrLf & _
                                    vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToUpper() & "}}")
            CheckRegistryProgId = True: Exit Function
        End If

        ' Example: with required {A} and registered {A} the result is True; with registered {B}
        ' both GUIDs are logged and False is returned.
        tGUIDReg = New Guid(sName)
        If Not tGUID.Equals(tGUIDReg) Then
            Log("CheckRegistryProgId: Not equals GUIDs. " & sProgID & vbCrLf & _
                                    vbTab & "Required GUID={{" & tGUID.ToString.ToUpper() & "}}, " & _
                                    vbCrLf & vbTab & "Registry GUID={{" & tGUIDReg.ToString.ToUpper() & "}}")
            CheckRegistryProgId = False: Exit Function
        End If

        CheckRegistryProgId = True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Single-interface overload of the COM path; it delegates to the array overload.
''' </summary>
Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, _
    ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, _
    ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        GetObjectsByInterfaceCOM = GetObjectsByInterfaceCOM(sObjectsFile, New String() {sInterfaceGUID}, _
            sCOMPrefix, bCheckRegistrationLocation, asProgIDs, nCount)
            
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Lists every coclass in the type library that implements all the given interfaces, each mapped to
''' its registered ProgID. The outputs are reset first, so on early failure the caller gets an empty
''' array and a zero count.
''' </summary>
Public Function GetObjectsByInterfaceCOM(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, _
    ByVal sCOMPrefix As String, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, _
    ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
        
    Try
        Dim oApp As New TLI.TLIApplication
        Dim oTlInfo As TLI.TypeLibInfo, oTlInfoReg As TLI.TypeLibInfo
        Dim oTlCoInfo As TLI.CoClassInfo
        Dim oTlIntInfo As TLI.InterfaceInfo
        Dim sProgID As String = Nothing
        Dim atGUID() As Guid
        Dim abImplemented() As Boolean
        Dim bValid As Boolean
        Dim tGUID As Guid
        Dim nIntGUIDIdx As Integer
        Dim nIntfIdx As Integer
        
        ' ReDim to -1 gives an empty array with UBound -1, so ReDim Preserve at index 0 later
        ' grows it to one element.
        ReDim asProgIDs(-1)
        nCount = 0
        ' atGUID and abImplemented are indexed in parallel with asInterfaceGUID. A string that is
        ' not a valid GUID throws here and ends in the handler.
        ReDim atGUID(UBound(asInterfaceGUID))
        ReDim abImplemented(UBound(asInterfaceGUID))
        
        For nIntGUIDIdx = 0 To UBound(asInterfaceGUID)
            atGUID(nIntGUIDIdx) = New Guid(asInterfaceGUID(nIntGUIDIdx))
        Next
        oTlInfo = oApp.TypeLibInfoFromFile(sObjectsFile)
        oTlInfoReg = oApp.TypeLibInfoFromRegistry(oTlInfo.GUID, oTlInfo.MajorVersion, oTlInfo.MinorVersion, oTlInfo.LCID)
        ' Compares the file passed in with the file the registry records for the same library
        ' identity, ignoring case.
        If StrComp(oTlInfo.ContainingFile, oTlInfoReg.ContainingFile, vbTextCompare) <> 0 Then
            ' A registered path ending in ".vbp" or ".vbg" is treated as an IDE session and never
            ' counts as a mismatch. The suffix test is binary, so only these lowercase extensions
            ' match.
            If StrComp(Right(oTlInfoReg.ContainingFile, 4), ".vbp", CompareMethod.Binary) <> 0 And _
                StrComp(Right(oTlInfoReg.ContainingFile, 4), ".vbg", CompareMethod.Binary) <> 0 Then
                Log("GetObjectsByInterfaceCOM: Library registered on different location. File=" & oTlInfo.ContainingFile & _
                  ", Registered: " & oTlInfoReg.ContainingFile)
                ' A mismatch aborts only when bCheckRegistrationLocation is set; otherwise it is
                ' logged and discovery continues from the file's own type info.
                If bCheckRegistrationLocation Then
                    GetObjectsByInterfaceCOM = False
                    Exit Function
                End If
            Else
                Log("Running in VB IDE: " & oTlInfoReg.ContainingFile & " (" & oTlInfo.ContainingFile & ")")
            End If
        End If
        For Each oTlCoInfo In oTlInfo.CoClasses
            ' Flags are cleared for each coclass, so interfaces found on an earlier coclass do not
            ' count toward this one.
            For nIntfIdx = 0 To UBound(abImplemented)
                abImplemented(nIntfIdx) = False
            Next
            For Each oTlIntInfo In oTlCoInfo.Interfaces
                tGUID = New Guid(oTlIntInfo.GUID)
                ' Example: with interfaces {A, B} and a coclass listing A, X, B, the match on A
                ' sets flag 0 while flag 1 is still False, and X matches nothing. The match on B
                ' sets flag 1, all flags are now True, and the coclass is resolved to a ProgID.
                For nIntGUIDIdx = 0 To UBound(atGUID)
                    If tGUID.Equals(atGUID(nIntGUIDIdx)) Then
                        abImplemented(nIntGUIDIdx) = True
                        bValid = True
                        For nIntfIdx = 0 To UBound(abImplemented)
                            If Not abImplemented(nIntfIdx) Then
                                bValid = False
                                Exit For
                            End If
                        Next
                        If bValid Then
                            ' tGUID is reused here for the coclass CLSID, which GetProgId looks up
                            ' in the registry.
                            tGUID = New Guid(oTlCoInfo.GUID)
                            If GetProgId(tGUID, sProgID) Then
                                'verify whether the same object is not already registered in the registry
                                If CheckRegistryProgId(sProgID, tGUID) Then
                                    ' The array grows one slot at a time, and nCount is always its
                                    ' element count. CShort raises an overflow past 32767 entries.
                                    ReDim Preserve asProgIDs(nCount)
                                    ' sCOMPrefix is prepended only on this COM path; the .NET path
                                    ' stores plain names.
                                    asProgIDs(nCount) = sCOMPrefix & sProgID
                                    nCount = CShort(nCount + 1)
                                Else
                                    Log("GetObjectsByInterfaceCOM: ProgId and CLSID didn't match the registry." & vbCrLf & _
                                                          vbTab & sProgID & ", GUID={{" & tGUID.ToString.ToString & "}}")
                                End If
                            End If
                            ' Leaves only the GUID loop; the scan continues with the coclass's
                            ' next interface.
                            Exit For
                        End If
                    End If
                Next
            Next
        Next
        ' True means the scan finished, even if nothing matched, so callers should check nCount.
        GetObjectsByInterfaceCOM = True
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Single-interface overload of the .NET path; it delegates to the array overload.
''' </summary>
Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal sInterfaceGUID As String, _
    ByVal oBaseType As Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, _
    ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        GetObjectsByInterfaceNET = GetObjectsByInterfaceNET(sObjectsFile, New String() {sInterfaceGUID}, oBaseType, bCheckRegistrationLocation, asProgIDs, nCount)
            
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Decides whether a referenced assembly version sCheckVer is acceptable. It uses the
''' bindingRedirect oldVersion range sOldVer, its newVersion sNewVer and the application's version
''' sAppVer. Any version string without a wildcard must parse as a Version, or the constructor
''' throws to the caller.
''' </summary>
Private Function IsVersionValid(ByVal sCheckVer As String, ByVal sOldVer As String, _
                ByVal sNewVer As String, ByVal sAppVer As String) As Boolean
    
    Dim nSepPos As Integer
    Dim verBase As Version
    Dim verLower As Version
    Dim verHigher As Version
    Dim verUpper As Version
    Dim verApp As Version
    Dim sLowerVer As String
    Dim sHigherVer As String
    
    'Check for `equal version` case first
    If sNewVer.CompareTo(sCheckVer) = 0 Then
        'Equal version required
        IsVersionValid = True
        Exit Function
    End If
    
    'Parse `sOldver` string to `lower` and `higher` versions
    nSepPos = sOldVer.LastIndexOf("-"c)
    If nSepPos < 0 Then
        sLowerVer = sOldVer
        sHigherVer = sOldVer
    Else
        sLowerVer = sOldVer.Substring(0, nSepPos)
        sHigherVer = sOldVer.Substring(nSepPos + 1, sOldVer.Length - nSepPos - 1)
    End If
    
    'If wildcards are in the version, do not try to compare
    If sLowerVer.IndexOf("*"c) >= 0 Or sHigherVer.IndexOf("*"c) >= 0 Then
        'Do not perform version check
        IsVersionValid = True
        Exit Function
    End If
    
    'Create version object
    verBase = New Version(sCheckVer)
    verLower = New Version(sLowerVer)
    verHigher = New Version(sHigherVer)
    verUpper = New Version(sNewVer)
    verApp = New Version(sAppVer)
    
    If verUpper.CompareTo(verApp) <> 0 Then
        If verBase.CompareTo(verApp) <> 0 Then
            IsVersionValid = False
            Exit Function
        End If
        IsVersionValid = True
        Exit Function
    End If
    
    ' Compare versions
    If verLower.CompareTo(verHigher) = 0 And verLower.CompareTo(verUpper) = 0 Then
        ' Special case to allow assemblies without references to be loaded
        IsVersionValid = True
        Exit Function
    End If
    
    ' Set correct interval
    If verHigher.CompareTo(verLower) < 0 Then
        verLower = New Version(sHigherVer)
        verHigher = New Version(sLowerVer)
    End If
    
    ' check version
    If verBase.CompareTo(verLower) < 0 Then
        ' check version is lower than the limit
        IsVersionValid = False
    ElseIf verBase.CompareTo(verLower) >= 0 And verBase.CompareTo(verHigher) <= 0 Then
        ' check version is equal or higher than the limit and lower or equal the upper limit
        IsVersionValid = True
    ElseIf verBase.CompareTo(verHigher) > 0 Then
        ' Version is higher than allowed
        IsVersionValid = False
    End If
    
End Function

''' <summary>
''' Gatekeeper run before an assembly's types are read. It checks either the one reference named in
''' the .config binding redirect, or, when that name is empty, the first reference starting with
''' "otbase" against the application version. With no usable redirect it returns True. On
''' incompatibility it asks the user, returning False on Yes and throwing on No.
''' </summary>
Private Function IsAssemblyVersionMatched(ByVal sObjectsFile As String) As Boolean
    
    Dim sOTBASE_PREFIX As String = "otbase"
    Dim sAsmName As String, sAppVer As String
    Dim arrAssemblies() As AssemblyName
    Dim asmName As AssemblyName
    Dim nLwrBnd As Integer, nIdx As Integer
    
    ' Check OT self compatibilities
    Dim sAsm As String = Nothing
    Dim sOldVer As String = Nothing
    Dim sNewVer As String = Nothing
    
    Try
        ' No config file or an incomplete redirect means there is no version policy to enforce.
        If Not GetOTBindRedirectString(sAsm, sOldVer, sNewVer) Then
            IsAssemblyVersionMatched = True
            Exit Function
        End If
        
        'Get reference assemblies and test all dependences
        arrAssemblies = System.Reflection.Assembly.LoadFrom(sObjectsFile).GetReferencedAssemblies()
        nLwrBnd = arrAssemblies.GetLowerBound(0)
        sAppVer = GetAssemblyVersion()
        
        'Iterate through all assemblies
        For nIdx = arrAssemblies.GetUpperBound(0) To nLwrBnd Step -1
            asmName = CType(arrAssemblies.GetValue(nIdx), AssemblyName)
            sAsmName = asmName.Name.ToString.ToLower
            ' The ElseIf below belongs to this test, so the "otbase" rule applies only when the
            ' configured assembly name is empty.
            If sAsm.Length > 0 Then 'OT can have certain assembly configured
                'Check only configured one
                If sAsmName.ToLower.CompareTo(sAsm.ToLower()) = 0 Then
                    'Check therm versions
                    If Not IsVersionValid(asmName.Version.ToString, sOldVer, sNewVer, sAppVer) Then
                        'Versions an not match
                        asmName = Nothing
                        arrAssemblies = Nothing
                        Throw New Exception("Incompatible version found: " & sObjectsFile)
                    End If
                    IsAssemblyVersionMatched = True
                    'No other assembly can be configured
                    Exit Function
                End If
                'Not the correct assembly
                
            ElseIf sAsmName.ToLower().StartsWith(sOTBASE_PREFIX.ToLower) Then
                ' OT have to be configured on `*-*` for all assemblies '(No .config)
                If asmName.Version.ToString <> sAppVer Then
                'Versions an not match
                    asmName = Nothing
                    arrAssemblies = Nothing
                    Throw New Exception("Incompatible version found: " & sObjectsFile)
                End If
                ' Version match
                IsAssemblyVersionMatched = True
                'No other assembly can be configured
                Exit Function
            End If
        Next
        'Not the expected file
        asmName = Nothing
        arrAssemblies = Nothing
        ' Reaching this point means no reference qualified. This message also starts with
        ' "Incompatible version", so it leads to the same prompt below.
        Throw New Exception("Incompatible version found: " & sObjectsFile & _
                            " - No matching Assembly.")
    
    Catch ex As Exception
        Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & ex.Message)
        ' Only the incompatibility exceptions raised above prompt the user. Anything else is
        ' rethrown as a plain Exception carrying only the message.
        If ex.Message.StartsWith("Incompatible version") Then
            ' Just show Error message about incompatibility
            If (MessageBox.Show("Incompatible version found: " & sObjectsFile & " may need to be recompiled." & _
                    vbCrLf & vbCrLf & _
                    "Select Yes button to continue running OmniTrader and all your setting related to this file will be lost." & _
                    vbCrLf & _
                    "Select No button to terminate OmniTrader and prevent lost settings related to this file.", _
                    "WARNING - File incompatible", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No) Then
                Log("IsAssemblyVersionMatched(" & sObjectsFile & "). Exception: " & ex.Message & _
                        "  User select terminating OT.")
                ' Answering No rethrows. The callers shown turn this into a False result, except
                ' GetObjectsByBaseTypeNET, which rethrows it.
                Throw New Exception(ex.Message)
            End If
            
            'If the user selects to continue, the file is reported as not matching and is not loaded
            IsAssemblyVersionMatched = False
            Exit Function
        End If
        
        Throw New Exception(ex.Message)
   
    End Try
    
End Function

''' <summary>
''' Lists the public, COM-visible types that implement all the given interface GUIDs according to
''' their COM type info. When oBaseType is given, it also lists types whose immediate base type is
''' exactly oBaseType. Any exception is logged and turned into False, including the one thrown when
''' the user declines an incompatible version.
''' </summary>
Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal asInterfaceGUID() As String, _
                        ByVal oBaseType As Type, ByVal bCheckRegistrationLocation As Boolean, ByRef asProgIDs() As String, _
                            ByRef nCount As Short) As Boolean
   
    Dim sNativeInfo As String = String.Empty
    Try
        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If
            
            Dim tyObject As Type
            ' Sized to the input. An empty GUID array makes every COM-visible type match, because
            ' the all-GUIDs check returns True without looking at the type.
            Dim atyInterfaceGuid(asInterfaceGUID.Length - 1) As Guid
            Dim nIntGUIDIdx As Integer
            Dim sProgID As String
            
            For nIntGUIDIdx = 0 To asInterfaceGUID.Length - 1
                atyInterfaceGuid(nIntGUIDIdx) = New Guid(asInterfaceGUID(nIntGUIDIdx))
            Next
            
            ' Only nCount is reset, and asProgIDs is resized only when a type is added. With no
            ' matches the array keeps what the caller passed, so nCount is the reliable length.
            nCount = 0
            
            For Each tyObject In GetTypes(System.Reflection.Assembly.LoadFrom(sObjectsFile))
                ' Types hidden from COM are skipped before the type-info checks.
                If Not Marshal.IsTypeVisibleFromCom(tyObject) Then
                    Continue For
                End If
                If ImplementsInterfaceNET(sObjectsFile, tyObject, atyInterfaceGuid) Then
                    'get progid attribute from type by the class
                    sProgID = GetProgIdNET(tyObject)
                    ' The type's GUID must equal the CLSID registered for its ProgID.
                    If CheckRegistryProgId(sProgID, tyObject.GUID) Then
                        ReDim Preserve asProgIDs(nCount)
                        asProgIDs(nCount) = sProgID
                        nCount = CShort(nCount + 1)
                    Else
                        Log("GetObjectsByInterfaceNET: ProgId and CLSID didn't match the registry." & vbCrLf & _
                            vbTab & sProgID & ", GUID={{" & tyObject.GUID.ToString.ToUpper() & "}}")
                    End If
                ElseIf tyObject.BaseType Is oBaseType And oBaseType IsNot Nothing Then
                    ReDim Preserve asProgIDs(nCount)
                    ' Namespace & "." & Name gives names such as "Plugins.Scanner". A type with no
                    ' namespace gives ".Scanner", and a nested type's name omits its outer type.
                    asProgIDs(nCount) = tyObject.Namespace & "." & tyObject.Name
                    nCount = CShort(nCount + 1)
                End If
            Next
            
            Return True
            
        Catch ex As Exception
            Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & ex.Message)
            Return False
        End Try
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Reflection-only variant that lists types whose interface list contains oInterface. Matching is
''' by Type identity, so oInterface must be the same Type object that the loaded assembly
''' references. No COM-visibility or registry checks are made, and asObjects receives Namespace.Name
''' strings of the form CreateDotNetObject's .NET branch expects.
''' </summary>
Public Function GetObjectsByInterfaceNET(ByVal sObjectsFile As String, ByVal oInterface As Type, _
                ByRef asObjects() As String, ByRef nCount As Short) As Boolean
    Dim sNativeInfo As String = String.Empty
    Try
        Try
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                'Do not fail - the 'NON-COMPATIBLE version' specific message was shown to user.
                Return False
            End If
            
            nCount = 0
            Dim tyObject As Type
            
            For Each tyObject In GetTypes(System.Reflection.Assembly.LoadFrom(sObjectsFile))
                ' GetInterfaces includes inherited interfaces, so subclasses and derived
                ' interfaces returned by GetTypes are listed too. Exit For adds each type only
                ' once.
                For Each tyInterface As Type In tyObject.GetInterfaces()
                    If oInterface Is tyInterface Then
                        ReDim Preserve asObjects(nCount)
                        asObjects(nCount) = tyObject.Namespace & "." & tyObject.Name
                        nCount = CShort(nCount + 1)
                        Exit For
                    End If
                Next
            Next
            
            Return True
        Catch ex As Exception
            Log("GetObjectsByInterfaceNET(" & sObjectsFile & "). Exception: " & ex.Message)
            Return False
        End Try
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' Advances nav along its siblings until one is named sNode, ignoring case, testing the current
''' node first. On True nav is left on the match; on False it is left on the last sibling.
''' </summary>
Private Function IsNameFound(ByVal sNode As String, ByRef nav As Xml.XPath.XPathNavigator) As Boolean

    IsNameFound = False
    Do
        IsNameFound = nav.Name.ToLower.CompareTo(sNode.ToLower) = 0
    Loop While Not IsNameFound AndAlso nav.MoveToNext()
    
End Function
''' <summary>
''' Reads the application's &lt;exe name&gt;.exe.config and returns the first assemblyIdentity name
''' and the first bindingRedirect oldVersion and newVersion found anywhere in it. It returns True
''' only when all three exist. Outputs already read stay set on a False return.
''' </summary>
Private Function GetOTBindRedirectString(ByRef sAssembly As String, ByRef sOldVer As String, ByRef sNewVer As String) As Boolean

    Dim xmlDoc As New XmlDocument
    Dim nsMgr As New XmlNamespaceManager(xmlDoc.NameTable)
    Dim xmlNode As XmlNode
    Dim sConfFile As String = AppPath & "\" & GetEXEName() & ".exe.config"
    
    If Not FileExists(sConfFile) Then
        Return False
    End If
    
    ' Binding elements live in the assembly-binding XML namespace, so the XPath queries need a
    ' prefix mapped to it; unprefixed queries would find nothing.
    nsMgr.AddNamespace("a", "urn:schemas-microsoft-com:asm.v1")
    ' With no resolver, loading does not fetch external DTDs or entities.
    xmlDoc.XmlResolver = Nothing
    xmlDoc.Load(sConfFile)

    ' SelectSingleNode returns the first match in document order. With several dependentAssembly
    ' entries, the three values may therefore come from different entries.
    xmlNode = xmlDoc.SelectSingleNode("//a:assemblyIdentity/@name", nsMgr)
    If xmlNode Is Nothing Then
        Return False
    End If
    sAssembly = xmlNode.Value
    
    xmlNode = xmlDoc.SelectSingleNode("//a:bindingRedirect/@oldVersion", nsMgr)
    If xmlNode Is Nothing Then
        Return False
    End If
    sOldVer = xmlNode.Value
    
    xmlNode = xmlDoc.SelectSingleNode("//a:bindingRedirect/@newVersion", nsMgr)
    If xmlNode Is Nothing Then
        Return False
    End If
    sNewVer = xmlNode.Value
    xmlDoc = Nothing
    xmlNode = Nothing
    nsMgr = Nothing

    Return True
    
End Function
''' <summary>
''' Lists non-abstract types that have oBaseClassType anywhere in their base chain, as
''' Namespace.Name strings. Unlike the .NET interface listers, failures here are logged and then
''' rethrown instead of returning False.
''' </summary>
Public Function GetObjectsByBaseTypeNET(ByVal sObjectsFile As String, ByVal oBaseClassType As Type, _
    ByRef asProgIDs() As String, ByRef nCount As Short) As Boolean

    Dim sNativeInfo As String = String.Empty
    Try
        Try
            ' The version check runs before the null test, so the compatibility prompt can appear
            ' even when oBaseClassType is Nothing.
            If Not IsAssemblyVersionMatched(sObjectsFile) Then
                Return False
            End If
            
            If oBaseClassType Is Nothing Then
                Return False
            End If
            
            nCount = 0
            Dim tyObject As Type
            Dim tyBase As Type
            Dim bHasBaseClass As Boolean
            
            For Each tyObject In GetTypes(System.Reflection.Assembly.LoadFrom(sObjectsFile))
                'check if the type is a the given base class
                bHasBaseClass = False
                ' Walks the whole chain up to Object; for example, C inherits B, which inherits A,
                ' so C matches when oBaseClassType is A. Interfaces have no BaseType and never
                ' match.
                tyBase = tyObject.BaseType
                Do While Not tyBase Is Nothing
                    bHasBaseClass = bHasBaseClass Or tyBase Is oBaseClassType
                    tyBase = tyBase.BaseType
                Loop
                ' Use only not abstract classes
                If bHasBaseClass AndAlso Not tyObject.IsAbstract Then
                    ReDim Preserve asProgIDs(nCount)
                    asProgIDs(nCount) = tyObject.Namespace & "." & tyObject.Name
                    nCount = CShort(nCount + 1)
                End If
            Next
            
            Return True
        Catch ex As Exception
            Log("GetObjectsByBaseTypeNET(" & sObjectsFile & "). Exception: " & ex.Message)
            Throw New Exception(ex.Message)
        End Try
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function


''' <summary>
''' Collects public and nested-public classes and interfaces from every module of the assembly,
''' skipping structures and enums. On failure it logs, shows a message box naming the module being
''' read, and rethrows with the message only.
''' </summary>
Private Function GetTypes(ByVal oAssembly As System.Reflection.Assembly) As Object()

    Dim aysTypes As ArrayList = New ArrayList
    ' Declared outside the loop so the handler can name the module that failed.
    Dim tyModule As System.Reflection.[Module] = Nothing

    If oAssembly Is Nothing Then
        Throw New ArgumentNullException("assembly")
    End If

    Try
        Dim tyType As Type
        Dim oModule As System.Reflection.[Module]

        For Each oModule In oAssembly.GetModules()
            tyModule = oModule
            ' Module.GetTypes can fail when a dependency cannot be loaded, which lands in the
            ' handler below.
            For Each tyType In tyModule.GetTypes()
                If (tyType.IsPublic Or tyType.IsNestedPublic) And (tyType.IsClass Or tyType.IsInterface) Then
                    aysTypes.Add(tyType)
                End If
            Next
        Next

    Catch ex As Exception
    
        If tyModule Is Nothing Then
            Log("Module GetTypes(Nothing). Exception: " & ex.Message)
            MsgBox("Module GetTypes(Nothing). Exception: " & ex.Message)
        Else
            Log("Module GetTypes(" & tyModule.Name & "). Exception: " & ex.Message)
            MsgBox("Module GetTypes(" & tyModule.Name & "). Exception: " & ex.Message)
        End If
        Throw New Exception(ex.Message)
        
    End Try

    ' The elements are Type objects stored in an Object array, and the callers iterate them as
    ' Type.
    Return CType(aysTypes.ToArray(), Object())

End Function

''' <summary>
''' Reads a class's COM type info. It requires ClassInterfaceAttribute and a coclass type kind,
''' collects the GUID of each referenced implemented interface into atyInterfaces, and sets
''' tyClassId and sProgId. It returns False when any requirement fails, or when no interface or a
''' Guid.Empty class ID is found.
''' </summary>
Private Function GetClassInfoNET(ByVal tyType As Type, ByRef sProgId As String, _
        ByRef tyClassId As Guid, ByRef atyInterfaces() As Guid) As Boolean
        
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim apClassInterface() As Object
        Dim pInterface As IntPtr
        Dim pTypeAttr As IntPtr
        Dim utiCoClass As UCOMITypeInfo
        Dim utiInterface As UCOMITypeInfo
        Dim taCoclass As ComTypes.TYPEATTR
        Dim taInterface As ComTypes.TYPEATTR

        apClassInterface = tyType.GetCustomAttributes(GetType(ClassInterfaceAttribute), True)

        sProgId = ""
        tyClassId = Guid.Empty
        ' Outputs are cleared up front, so an early False return leaves them empty.
        atyInterfaces = Nothing

        ' If the class doesn't have a public interface, stop here.
        If apClassInterface.Length = 0 Then
            Return False
        End If

        ' Get the ITypeInfo of the class from the metadata COM+ type.
        pInterface = Marshal.GetITypeInfoForType(tyType)

        If pInterface.Equals(IntPtr.Zero) Then
            Return False
        End If

        ' Wraps the native ITypeInfo pointer in a runtime callable wrapper, so its methods can be
        ' called through UCOMITypeInfo.
        utiCoClass = CType(Marshal.GetObjectForIUnknown(pInterface), UCOMITypeInfo)
        ' From The ITypeInfo get the TypeAttr that has the information of the class.
        utiCoClass.GetTypeAttr(pTypeAttr)
        'UPGRADE_WARNING: Tipo de estrutura TYPEATTR não pode ser convertida em Objeto e possui o comportamento diferente. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="1EED7ECC-410C-4A39-BCD8-D140BD748834"'
        taCoclass = CType(Marshal.PtrToStructure(pTypeAttr, GetType(ComTypes.TYPEATTR)),  _
                ComTypes.TYPEATTR)

        ' If the class is not TKIND_COCLASS, isn't a class in COM+ metadata.
        If taCoclass.typekind <> ComTypes.TYPEKIND.TKIND_COCLASS Then
            Return False
        End If

        ' If exists references to interface type.
        For nCount = 0 To taCoclass.cImplTypes - 1
            Dim iInterface As Integer

            ' Get the implementation type handle of the class.
            utiCoClass.GetRefTypeOfImplType(nCount, iInterface)

            ' If exists handle get the ITypeInfo of this interface.
            If Not iInterface = 0 Then
                Dim pInterfaceAttr As IntPtr

                utiCoClass.GetRefTypeInfo(iInterface, utiInterface)
                ' Get the interface ID.
                utiInterface.GetTypeAttr(pInterfaceAttr)
                'UPGRADE_WARNING: Tipo de estrutura TYPEATTR não pode ser convertida em Objeto e possui o comportamento diferente. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="1EED7ECC-410C-4A39-BCD8-D140BD748834"'
                taInterface = CType(Marshal.PtrToStructure(pInterfaceAttr,  _
                                    GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)
                ' nIndex starts at 0 and counts stored GUIDs, so ReDim Preserve grows
                ' atyInterfaces by one per interface.
                ReDim Preserve atyInterfaces(nIndex)
                atyInterfaces(nIndex) = taInterface.guid

                ' Local the next position of array
                nIndex = nIndex + 1

                ' Release the typeAttr of the interface
                utiInterface.ReleaseTypeAttr(pInterfaceAttr)
            End If
        Next nCount
        ' Releases the coclass TYPEATTR from GetTypeAttr once its fields are no longer needed.
        utiCoClass.ReleaseTypeAttr(pTypeAttr)

        tyClassId = tyType.GUID

        ' If do not implement any interface then return false
        If nIndex = 0 Or tyClassId.Equals(Guid.Empty) Then
            Return False
        End If

        ' Gets the class identification
        apClassInterface = tyType.GetCustomAttributes(GetType(ProgIdAttribute), True)

        ' A ProgIdAttribute takes precedence; without one the full type name is used, the same
        ' rule as GetProgIdNET.
        If apClassInterface.Length = 0 Then
            sProgId = tyType.FullName
        Else
            sProgId = CType(apClassInterface(0), ProgIdAttribute).Value
        End If

        Return True
    End Function

''' <summary>
''' Returns the ProgIdAttribute value, including inherited attributes, or else the type's FullName.
''' For example, this gives "Plugins.Scanner", or "Outer+Inner" for a nested type.
''' </summary>
Private Function GetProgIdNET(ByVal tyType As Type) As String
        
        Dim apClassInterface() As Object
        
        apClassInterface = tyType.GetCustomAttributes(GetType(ProgIdAttribute), True)
    
        If apClassInterface.Length = 0 Then
            Return tyType.FullName
        Else
            Return CType(apClassInterface(0), ProgIdAttribute).Value
        End If
    End Function

    ''' <summary>
    ''' True only when the type implements every GUID in the array; an empty array returns True
    ''' without inspecting the type.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As Type, _
                ByVal atyInterfaceId() As Guid) As Boolean
        Dim nCount As Integer

        For nCount = 0 To atyInterfaceId.Length - 1
            If Not ImplementsInterfaceNET(sObjectsFile, tyType, atyInterfaceId(nCount)) Then
                Return False
            End If
        Next nCount

        Return True
    End Function

    ''' <summary>
    ''' Looks for tyInterfaceId among the interfaces the coclass lists directly in its COM type
    ''' info. It returns False for types without ClassInterfaceAttribute, without type info, or
    ''' whose type info is not a coclass. Interfaces inherited by the listed interfaces are not
    ''' examined.
    ''' </summary>
    Private Function ImplementsInterfaceNET(ByVal sObjectsFile As String, ByVal tyType As Type, _
                ByVal tyInterfaceId As Guid) As Boolean
        Dim apClassInterface() As Object
        Dim pInterface As IntPtr
        Dim pTypeAttr As IntPtr
        Dim utiCoClass As UCOMITypeInfo
        Dim utiInterface As UCOMITypeInfo
        Dim taCoclass As ComTypes.TYPEATTR
        Dim taInterface As ComTypes.TYPEATTR
        Dim nCount As Integer
        Dim protSupported As Boolean
        Dim i As Integer

        Try
            apClassInterface = tyType.GetCustomAttributes(GetType(ClassInterfaceAttribute), True)
            ' i records the last step reached, so the handler's log line shows where an exception
            ' occurred.
            i = 0
            If apClassInterface.Length = 0 Then
                Return False
            End If
            ' Get the ITypeInfo of the class from the
            '   metadata COM+ type.
            i = 1
            pInterface = Marshal.GetITypeInfoForType(tyType)

            If pInterface.Equals(IntPtr.Zero) Then
                Return False
            End If
            i = 2
            utiCoClass = CType(Marshal.GetObjectForIUnknown(pInterface), UCOMITypeInfo)
            ' GetITypeInfoForType returns a pointer that already holds a reference. The wrapper
            ' keeps its own reference, so this release balances the count.
            Marshal.Release(pInterface)
            i = 3
            ' From The ITypeInfo get the TypeAttr that has the
            '   information of the class.
            utiCoClass.GetTypeAttr(pTypeAttr)
            'UPGRADE_WARNING: Tipo de estrutura TYPEATTR não pode ser convertida em Objeto e possui o comportamento diferente. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="1EED7ECC-410C-4A39-BCD8-D140BD748834"'
            taCoclass = CType(Marshal.PtrToStructure(pTypeAttr, GetType(ComTypes.TYPEATTR)), ComTypes.TYPEATTR)

            ' If the class is not TKIND_COCLASS, isn't a class in
            '   COM+ metadata.
            If taCoclass.typekind <> ComTypes.TYPEKIND.TKIND_COCLASS Then
                ' The attribute block must be released on this early return as well.
                utiCoClass.ReleaseTypeAttr(pTypeAttr)
                Return False
            End If
            i = 4
            ' If exists references to interface type.
            For nCount = 0 To taCoclass.cImplTypes - 1
                Dim iInterface As Integer

                ' Get the implementation type handle of the class.
                utiCoClass.GetRefTypeOfImplType(nCount, iInterface)

                ' If exists handle get the ITypeInfo of this interface.
                If Not iInterface = 0 Then
                    Dim pInterfaceAttr As IntPtr
                    
                    i = 5
                    utiCoClass.GetRefTypeInfo(iInterface, utiInterface)
                    i = 6
                    ' Get the interface ID.
                    i = 7
                    utiInterface.GetTypeAttr(pInterfaceAttr)
                    'UPGRADE_WARNING: Tipo de estrutura TYPEATTR não pode ser convertida em Objeto e possui o comportamento diferente. Clique aqui para obter mais informações: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="1EED7ECC-410C-4A39-BCD8-D140BD748834"'
                    taInterface = CType(Marshal.PtrToStructure(pInterfaceAttr, GetType(ComTypes.TYPEATTR)),  _
                            ComTypes.TYPEATTR)

                    i = 8
                    ' protSupported keeps the result of the last interface compared, so it is True
                    ' only when the loop stopped on a match.
                    protSupported = taInterface.guid.Equals(tyInterfaceId)

                    'Release interface type info of current loop
                    i = 9
                    utiInterface.ReleaseTypeAttr(pInterfaceAttr)
                    'Find break
                    i = 10
                    If protSupported Then
                        Exit For
                    End If
                End If
            Next nCount
            i = 11
            ' One release for the single GetTypeAttr call made on the coclass.
            utiCoClass.ReleaseTypeAttr(pTypeAttr)
            Return protSupported

        Catch ex As Exception
            Log("Error Implementing " & sObjectsFile & " -" & CType(i, String))
            ' Rethrown after logging so the callers' handlers decide the outcome;
            ' GetObjectsByInterfaceNET turns it into False.
            Throw ex
        End Try
    End Function

''' <summary>
''' Creates an object either by ProgID through COM or, for .NET, by type name from the assembly at
''' sPath. In the .NET branch sProgID must be a full type name, such as the Namespace.Name strings
''' the listing functions return. Failures are logged with the object kind and rethrown.
''' </summary>
Public Function CreateDotNetObject(ByVal sProgID As String, ByVal sPath As String, ByVal bComObj As Boolean) As Object

    Dim sNativeInfo As String = String.Empty
    Try
        Try
            If bComObj Then
                ' An empty server name creates the object on the local machine.
                CreateDotNetObject = CreateObject(sProgID, "")
                Exit Function
            End If

            ' CreateInstanceFrom loads sPath if needed and returns a handle, which Unwrap turns
            ' into the object itself.
            CreateDotNetObject = Activator.CreateInstanceFrom(sPath, sProgID).Unwrap()

        Catch ex As Exception
            Log("Failed to create {0} object. ProgId={1}, Dll={2}", CStr(IIf(bComObj, "COM", ".NET")), sProgID, sPath)
            Throw ex
        End Try
            
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try
    
End Function

''' <summary>
''' True when the ProgID maps to a non-empty, parseable CLSID. Unlike CheckRegistryProgId, the
''' server file is not checked.
''' </summary>
Function ObjectRegistered(ByVal sProgID As String) As Boolean
    Dim sNativeInfo As String = String.Empty
    Dim tGUID As Guid
    Try
        ObjectRegistered = GetCLSID(sProgID, tGUID)
        
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

End Function

End Module
