' Shared helpers for a Windows Forms program. They find and name the running application from its
' entry assembly, inspect assemblies and the global assembly cache, clean and check file names,
' and move and restyle windows through user32 calls; they also do simple date and text checks and
' retry file renames. Most members wrap their body in a Try whose Catch runs only when
' FilterNativeException accepts the exception; a local string is passed to that filter and then
' appended to the text given to LogError. Handled exceptions end the member without a Return, so
' the caller gets the return type's default (Nothing, 0 or False), while exceptions the filter
' rejects reach the caller. The only module state is the two path strings behind AppPath and
' UserAppPath, plus the reserved-name table used by CheckReservedFileName.
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports System.Text
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports System.Threading


Public Module modAppUtils

    ''' <summary>
    ''' The nine characters that MakeValidUniqueFileName escapes; the doubled quote inside the
    ''' literal is a single quote character, and these are the same characters that FileNameFixup
    ''' strips one call at a time.
    ''' </summary>
    Const INVALID_FILE_CHARS As String = "\/:*?""<>|"

    ''' <summary>
    ''' SetWindowPos flag bits: SWP_NOSIZE makes the call ignore its cx and cy arguments and
    ''' SWP_NOMOVE ignores x and y, which is why the helpers below can pass -1 or stale values
    ''' there; these two are Friend so other modules can combine them with SetWindowPosAPI.
    ''' </summary>
    Friend Const SWP_NOSIZE As Integer = 1
    Friend Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOZORDER As Integer = 4
    Private Const SWP_NOACTIVATE As Integer = 16
    Private Const SWP_FRAMECHANGED As Integer = 32
    Private Const SWP_NOOWNERZORDER As Integer = 512
    ''' <summary>
    ''' Indices for GetWindowLong and SetWindowLong selecting the style word and the extended style
    ''' word; ShowTitleBar and MakeChildWindow read and rewrite the GWL_STYLE word using the WS_
    ''' bits below.
    ''' </summary>
    Private Const GWL_STYLE As Integer = -16
    Private Const GWL_EXSTYLE As Integer = -20
    Private Const WS_EX_MDICHILD As Integer = 64
    Private Const WS_EX_APPWINDOW As Integer = 262144
    ''' <summary>
    ''' Some bit values repeat: WS_MINIMIZEBOX equals WS_GROUP, WS_MAXIMIZEBOX equals WS_TABSTOP,
    ''' and WS_EX_APPWINDOW equals WS_THICKFRAME, so a bit's meaning depends on which style word it
    ''' is in and on the kind of window.
    ''' </summary>
    Private Const WS_MINIMIZEBOX As Integer = 131072
    Private Const WS_MAXIMIZEBOX As Integer = 65536
    Private Const WS_OVERLAPPED As Integer = 0
    ''' <summary>
    ''' The top bit of a 32-bit Integer is written in hex because it cannot be written as a positive
    ''' decimal literal of that type; as an Integer the value is negative.
    ''' </summary>
    Private Const WS_POPUP As Integer = &H80000000
    Private Const WS_CHILD As Integer = 1073741824
    Private Const WS_MINIMIZE As Integer = 536870912
    Private Const WS_VISIBLE As Integer = 268435456
    Private Const WS_DISABLED As Integer = 134217728
    Private Const WS_CLIPSIBLINGS As Integer = 67108864
    Private Const WS_CLIPCHILDREN As Integer = 33554432
    Private Const WS_MAXIMIZE As Integer = 16777216
    Private Const WS_CAPTION As Integer = 12582912
    Private Const WS_BORDER As Integer = 8388608
    Private Const WS_DLGFRAME As Integer = 4194304
    Private Const WS_VSCROLL As Integer = 2097152
    Private Const WS_HSCROLL As Integer = 1048576
    Private Const WS_SYSMENU As Integer = 524288
    Private Const WS_THICKFRAME As Integer = 262144
    Private Const WS_GROUP As Integer = 131072
    Private Const WS_TABSTOP As Integer = 65536
    Private Const SW_HIDE As Integer = 0
    Private Const SW_NORMAL As Integer = 1

    ''' <summary>
    ''' Ansi declares of user32 functions that take window handles as 32-bit Integers; the rectangle
    ''' argument is a pointer to unmanaged memory that must hold a TypeRect (four Integers), which
    ''' the callers allocate with AllocCoTaskMem and free themselves.
    ''' </summary>
    Private Declare Ansi Function GetWindowRectAPI Lib "user32" Alias "GetWindowRect" (ByVal hwnd As Integer, ByVal lpRect As IntPtr) As Integer
    Private Declare Ansi Function GetClientRectAPI Lib "user32" Alias "GetClientRect" (ByVal hwnd As Integer, ByVal lpRect As IntPtr) As Integer
    Friend Declare Ansi Function SetWindowPosAPI Lib "user32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Ansi Function SetParentAPI Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Ansi Function GetParentAPI Lib "user32" Alias "GetParent" (ByVal hWnd As Integer) As Integer
    Friend Declare Ansi Function SetWindowLongAPI Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer
    Private Declare Ansi Function GetWindowLongAPI Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Ansi Function EnableWindowAPI Lib "user32" Alias "EnableWindow" (ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
    Private Declare Ansi Function IsWindowVisibleAPI Lib "user32" Alias "IsWindowVisible" (ByVal hwnd As Integer) As Integer
    Private Declare Ansi Function GetDesktopWindowAPI Lib "user32" Alias "GetDesktopWindow" () As Integer

    ''' <summary>
    ''' Cache behind AppPath; Nothing or an empty string means it has not been computed yet, so the
    ''' getter recomputes it.
    ''' </summary>
    Private msAppPath As String

    Public Property AppPath() As String
        Get
            Dim sPath As String = String.Empty
            Try
                ' Returns the cached value or one assigned through the setter; assigning an empty
                ' string makes the next read recompute it from the assembly location.
                If Not msAppPath Is Nothing AndAlso msAppPath.Length > 0 Then
                    Return msAppPath
                End If

                Dim sAssemblyPath As String
                ' GetEntryAssembly returns Nothing when the process was not started from a managed
                ' executable, so the assembly that contains this module is used instead.
                If Not Assembly.GetEntryAssembly() Is Nothing Then
                    sAssemblyPath = Assembly.GetEntryAssembly().Location
                Else
                    sAssemblyPath = Assembly.GetExecutingAssembly().Location
                End If

                sAssemblyPath = System.IO.Path.GetDirectoryName(sAssemblyPath)

                ' Steps out of a plugins or dlls subfolder, compared in lower case, so the result
                ' is the application folder. For example, an assembly at C:\App\Plugins\X.dll
                ' gives C:\App\Plugins, whose last part lowers to plugins, so the result becomes
                ' C:\App. Only one level is removed.
                If System.IO.Path.GetFileName(sAssemblyPath).ToLower() = "plugins" _
                   Or System.IO.Path.GetFileName(sAssemblyPath).ToLower() = "dlls" Then
                    sAssemblyPath = System.IO.Path.GetDirectoryName(sAssemblyPath)
                End If

                msAppPath = sAssemblyPath
                Return sAssemblyPath
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                ' Reached only when FilterNativeException returns True for this exception; the
                ' getter then falls through without a Return, so the caller receives Nothing and
                ' the cache stays unset.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get

        Set(ByVal value As String)
            msAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the executable's file name without folder or extension, the same result as GetEXEName;
    ''' one special name in the literal below is reported as OS instead.
    ''' </summary>
    Function AppName() As String
        Dim sPath As String = String.Empty
        Try
            Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
            ' String.Compare with True ignores case, so any capitalisation of that name is mapped
            ' to OS.
            If String.Compare(sName, "VB6", True) = 0 Then
                sName = "OS"
            End If

            Return sName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    ''' <summary>
    ''' Simple assembly name, without version or culture, of the entry assembly or, when there is no
    ''' managed entry assembly, of this module's assembly; it can differ from AppName, which comes
    ''' from the executable's file name.
    ''' </summary>
    Public ReadOnly Property AppTitle() As String
        Get
            Dim sPath As String = String.Empty
            Try
                If Not Assembly.GetEntryAssembly() Is Nothing Then
                    Return Assembly.GetEntryAssembly().GetName().Name
                Else
                    Return Assembly.GetExecutingAssembly().GetName().Name
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property AppMajor() As Integer
        Get
            Dim sPath As String = String.Empty
            Try
                If Not Assembly.GetEntryAssembly() Is Nothing Then
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly().Location).ProductMajorPart
                Else
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMajorPart
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property AppMinor() As Integer
        Get
            Dim sPath As String = String.Empty
            Try
                If Not Assembly.GetEntryAssembly() Is Nothing Then
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly().Location).ProductMinorPart
                Else
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductMinorPart
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property AppRevision() As Integer
        Get
            Dim sPath As String = String.Empty
            Try
                If Not Assembly.GetEntryAssembly() Is Nothing Then
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly().Location).ProductBuildPart
                Else
                    Return System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductBuildPart
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Stored only by the UserAppPath setter; nothing in this module fills it, so the getter
    ''' returns Nothing until some caller assigns a value.
    ''' </summary>
    Private msUserAppPath As String

    Public Property UserAppPath() As String
        Get
            Dim sPath As String = String.Empty
            Try
                Return msUserAppPath
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Get

        Set(ByVal value As String)
            msUserAppPath = value
        End Set
    End Property


    ''' <summary>
    ''' Same result as AppName: the executable's base name, with the special name mapped to OS.
    ''' </summary>
    Public Function GetEXEName() As String
        Dim sPath As String = String.Empty
        Try
            Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) 'App.EXEName
            ' CompareMethod.Text ignores case here, matching the String.Compare call in AppName.
            If StrComp(sName, "VB6", CompareMethod.Text) = 0 Then
                sName = "OS"
            End If

            Return sName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    Public Function GetEXEVersion() As String
        Dim sPath As String = String.Empty
        Try

            ' CompareMethod.Binary is case-sensitive, so only the exact spelling takes this
            ' branch; it then returns the four-part assembly version of this module's assembly
            ' instead of the executable's product version text.
            If StrComp(System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath), "VB6", CompareMethod.Binary) = 0 Then
                Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
            Else
                ' ProductVersion is the product version string from the executable's version
                ' resource.
                Return FileVersionInfo.GetVersionInfo(Application.ExecutablePath).ProductVersion.ToString
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    Public Function GetProductName() As String
        Dim sPath As String = String.Empty
        Try
            ' Reads the product attribute of the assembly that contains this module, not the entry
            ' assembly; when the attribute is absent, GetCustomAttribute returns Nothing, reading
            ' Product throws, and the Catch filter decides what happens.
            Dim assemblyInfo As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Return DirectCast(Attribute.GetCustomAttribute(assemblyInfo, GetType(AssemblyProductAttribute)), AssemblyProductAttribute).Product
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    Public Function GetAssemblyVersion() As String
        Dim sPath As String = String.Empty
        Try
            Return Assembly.GetExecutingAssembly.GetName.Version.ToString
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    Public Function GetAssemblyVersion(ByVal sAssembly As String) As String
        Dim sPath As String = String.Empty
        Try
            Try
                ' ReflectionOnlyLoadFrom loads the file for inspection without running its code.
                ' Every exception from that load, whether a missing file, a file that is not a
                ' managed assembly or anything else, becomes an empty string, so callers can treat
                ' an empty result as "no readable assembly here".
                Return Reflection.Assembly.ReflectionOnlyLoadFrom(sAssembly).GetName.Version.ToString()
            Catch ioEx As System.IO.IOException
                Return ""
            Catch bifEx As BadImageFormatException
                Return ""
            Catch ex As Exception
                Return ""
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    ''' <summary>
    ''' Same probe as GetAssemblyVersion(String), reduced to a yes or no: True when the file loads
    ''' as a managed assembly for reflection-only inspection, False on any exception.
    ''' DebuggerStepThrough keeps the debugger from stepping into it.
    ''' </summary>
    <DebuggerStepThrough()> Public Function IsValidTypeLibNET(ByVal sTypeLibFile As String) As Boolean
        Dim sPath As String = String.Empty
        Try
            Try
                System.Reflection.Assembly.ReflectionOnlyLoadFrom(sTypeLibFile)
                Return True
            Catch ioEx As System.IO.IOException
                Return False
            Catch bifEx As BadImageFormatException
                Return False
            Catch ex As Exception
                Return False
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try

    End Function

    Public Function IsAssemblyInGAC(ByVal sAssembly As String, ByRef sVersion As String) As Boolean

        ' Walks the global assembly cache through the OSUtility.AssemblyCache enumerator and stops
        ' at the first entry whose name contains sAssembly as a case-sensitive substring, so a
        ' short name also matches longer names that contain it; that entry's version goes into
        ' sVersion. sVersion is left untouched when nothing matches.
        Dim sPath As String = String.Empty
        Try
            Dim env As OSUtility.AssemblyCache.CacheFlags = CType(0, OSUtility.AssemblyCache.CacheFlags)

            Dim aAssemblies() As String = {" "}
            Dim hr As Integer
            Dim enm As OSUtility.AssemblyCache.IAssemblyEnum
            Dim app As OSUtility.AssemblyCache.IAssemblyName = Nothing
            Dim buffer As New StringBuilder(256)
            Dim major As UInteger
            Dim minor As UInteger
            Dim M1Top As UShort
            Dim M1Bottom As UShort
            Dim M2Top As UShort
            Dim M2Bottom As UShort

            env = OSUtility.AssemblyCache.CacheFlags.ASM_CACHE_GAC
            ' ASM_CACHE_GAC limits the enumeration to the global cache; any non-zero result ends
            ' the search with False before enm is used.
            hr = OSUtility.AssemblyCache.Controllers.GetEnumerator(enm, IntPtr.Zero, IntPtr.Zero, env, IntPtr.Zero)

            If hr <> 0 Then
                Return False
            End If

            Do
                Dim count As UInteger
                Dim ptr As IntPtr = IntPtr.Zero
                Dim strText As String
                With enm
                    ' Each call yields the next cache entry in app; a non-zero result leaves the
                    ' loop, and the method then returns False.
                    hr = enm.GetNextAssembly(ptr, app, 0)
                End With

                If hr <> 0 Then

                    Exit Do

                End If

                ' count is set to the buffer capacity before every GetName call, so each call is
                ' given the full 256-character size.
                count = CType(buffer.Capacity, UInteger)
                app.GetName(count, buffer)


                strText = buffer.ToString

                ' GetVersion returns two 32-bit words, each holding two 16-bit parts, high part
                ' first. For example, major = 65538 splits into 65538 \ 65536 = 1 and 65538 Mod
                ' 65536 = 2, and minor = 196612 splits into 3 and 4, giving sVersion 1.2.3.4.
                If strText.IndexOf(sAssembly) >= 0 Then
                    app.GetVersion(major, minor)
                    M1Top = CType(major \ 65536, UShort)
                    M1Bottom = CType(major Mod 65536, UShort)
                    M2Top = CType(minor \ 65536, UShort)
                    M2Bottom = CType(minor Mod 65536, UShort)

                    sVersion = String.Format("{0}.{1}.{2}.{3}", M1Top, M1Bottom, M2Top, M2Bottom)

                    ' On both branches, each enumerated name object is released as soon as it has
                    ' been inspected, so COM references do not pile up while the whole cache is
                    ' walked.
                    Marshal.ReleaseComObject(app)
                    app = Nothing
                    Return True
                Else
                    Marshal.ReleaseComObject(app)
                    app = Nothing
                End If
            Loop

            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function


    '****************************************************************************************************
    '*
    '* File File/Directory functions
    '*
    '****************************************************************************************************
    Public Function FileExists(ByVal sPath As String) As Boolean

        ' FileInfo.Exists is False for a directory path as well as for a missing file, so folders
        ' need DirectoryExists. The native-info local has a different name here because sPath is
        ' already the parameter.
        Dim sNativeInfo As String = String.Empty
        Try
            Return (New IO.FileInfo(sPath).Exists)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeInfo, False)
        End Try
    End Function

    Public Function DirectoryExists(ByVal sDirectory As String) As Boolean

        Dim sPath As String = String.Empty
        Try
            ' DirectoryInfo.Exists is True only for an existing directory and False for a file of
            ' the same name.
            Return (New IO.DirectoryInfo(sDirectory).Exists)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try

    End Function

    '====================================================================================================
    'The timing routine
    '====================================================================================================
    Public Sub Timing(ByVal lPrevTicks As Long, ByVal sMessage As String)

        ' lPrevTicks should be an earlier Now.Ticks. DateTime ticks are 100 ns, so dividing by
        ' 10,000,000 gives seconds: a difference of 15,000,000 ticks logs sMessage followed by
        ' 1.500 sec. No separator is added, so callers end sMessage with their own space or colon.
        Dim sPath As String = String.Empty
        Try
            Dim lTicks As Long
            lTicks = Now.Ticks - lPrevTicks
            Log(sMessage & Format(lTicks / 10000000, "0.000") & " sec.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    Public Sub TraceTiming(ByVal lPrevTicks As Long, ByVal sMessage As String)

        ' Same measurement and text as Timing, but written to the Trace listeners instead of
        ' through Log.
        Dim sPath As String = String.Empty
        Try
            Dim lTicks As Long
            lTicks = Now.Ticks - lPrevTicks
            Trace.WriteLine(sMessage & Format(lTicks / 10000000, "0.000") & " sec.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    '-----------------------------------------------------------------------------
    ' Name: GetCaptionHeight
    '-----------------------------------------------------------------------------
    Public Function GetCaptionHeight(ByVal nBorderStyle As FormBorderStyle) As Integer
        ' Estimates how far a form's client area starts below its outer top edge by adding the
        ' caption height from SystemInformation to one or two border thicknesses for the border
        ' style. None gives 0, tool windows use the smaller tool-window caption height, and any
        ' value not listed is treated like Sizable.
        Dim sPath As String = String.Empty
        Try
            'User can tamper with caption bar but this should cover windows versions
            Select Case nBorderStyle
                Case FormBorderStyle.None
                    Return 0

                Case FormBorderStyle.FixedSingle
                    Return SystemInformation.CaptionHeight + SystemInformation.FixedFrameBorderSize.Height + SystemInformation.BorderSize.Height

                Case FormBorderStyle.FixedDialog
                    Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FixedFrameBorderSize.Height


                Case FormBorderStyle.Fixed3D
                    Return SystemInformation.CaptionHeight + SystemInformation.Border3DSize.Height + SystemInformation.FixedFrameBorderSize.Height

                Case FormBorderStyle.Sizable
                    Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height

                Case FormBorderStyle.FixedToolWindow
                    Return SystemInformation.ToolWindowCaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FixedFrameBorderSize.Height

                Case FormBorderStyle.SizableToolWindow
                    Return SystemInformation.ToolWindowCaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height

                Case Else
                    Return SystemInformation.CaptionHeight + SystemInformation.BorderSize.Height + SystemInformation.FrameBorderSize.Height

            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Name: FileNameFixup
    '-----------------------------------------------------------------------------
    Public Function FileNameFixup(ByVal sStr As String) As String
        'Search for invalid filename characters:
        'Invalid characters -> \/:?*"<>|

        Dim sPath As String = String.Empty
        ' Removes, rather than replaces, each of the nine characters and then cuts the result to
        ' 255 characters, so a:b?.txt becomes ab.txt; unlike MakeValidUniqueFileName, different
        ' inputs can therefore give the same result.
        Try

            sStr = Replace(sStr, "\", "")
            sStr = Replace(sStr, "/", "")
            sStr = Replace(sStr, ":", "")
            sStr = Replace(sStr, "?", "")
            sStr = Replace(sStr, "*", "")
            sStr = Replace(sStr, """", "")
            sStr = Replace(sStr, "<", "")
            sStr = Replace(sStr, ">", "")
            sStr = Replace(sStr, "|", "")

            ' The Nothing check guards the length test that follows.
            If Not sStr Is Nothing Then
                If sStr.Length > 255 Then sStr = sStr.Substring(0, 255)
            End If

            Return sStr
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Name: ValidFileName
    '-----------------------------------------------------------------------------
    Public Function ValidFileName(ByVal sFile As String, ByVal sPath As String, ByRef sErrorMessage As String) As Boolean

        Dim sNewFilePath As String = String.Empty
        Try
            ' A name counts as invalid exactly when FileNameFixup would change it; in that case
            ' sErrorMessage receives TL's result for the message text with sFile.
            If sFile <> FileNameFixup(sFile) Then
                sErrorMessage = TL("'%1' is an invalid filename! \nFilenames cannot contain the following characters: \/:?*""<>|", sFile)
                Return False
            ElseIf Len(sPath) > 255 Then
                sErrorMessage = TL("The filename is too long.")
                Return False
            Else
                sErrorMessage = ""
                Return True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNewFilePath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNewFilePath, False)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Name: MakeValidUniqueFileName
    '-----------------------------------------------------------------------------
    Public Function MakeValidUniqueFileName(ByVal sString As String) As String
        Dim sPath As String = String.Empty
        Try
            Dim sNewString As String
            Dim i As Integer

            'Filenames (and folder names) cannot contain the following characters:
            '\/:?*"<>|

            sNewString = ""
            ' Escapes instead of dropping: each invalid character becomes an underscore followed
            ' by its decimal character code, and each existing underscore is doubled, so distinct
            ' inputs stay distinct. For example, a:b_c gives a, then _58 for the colon, then b,
            ' then __ for the underscore, then c, making a_58b__c. sString must not be Nothing,
            ' because its Length is read.
            For i = 0 To sString.Length - 1
                If INVALID_FILE_CHARS.IndexOf(sString(i)) >= 0 Then
                    sNewString = sNewString & "_" & Convert.ToInt32(sString(i)).ToString
                ElseIf sString(i) = "_"c Then
                    sNewString = sNewString & "__"
                Else
                    sNewString = sNewString & sString(i)
                End If
            Next

            ' Reserved device names contain no underscore, so only input that needed no escaping
            ' can match one at this step.
            Return CheckReservedFileName(sNewString)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Name: CheckReservedFileName
    '-----------------------------------------------------------------------------
    Private masInvalidFileName() As String = New String() {"NUL", "LPT?", "COM?", "PRN", "AUX", "CON"}

    ''' <summary>
    ''' Compares the whole name, ignoring case, with the reserved device names in
    ''' masInvalidFileName, where an entry ending in ? stands for that prefix followed by a digit
    ''' from 1 to 9. A match gets a leading underscore, so com3 becomes _com3, while COM0, COM10 and
    ''' CON.txt come back unchanged because only exact whole-name matches count.
    ''' </summary>
    Public Function CheckReservedFileName(ByVal sFileName As String) As String
        Dim sPath As String = String.Empty
        Try
            Dim i As Integer
            Dim sTestName As String
            Dim nNO As Integer

            For i = 0 To masInvalidFileName.Length - 1
                ' A trailing ? marks a numbered device; for LPT? the inner loop tests LPT1 through
                ' LPT9.
                If masInvalidFileName(i).Chars(masInvalidFileName(i).Length - 1) = "?" Then
                    'Check for device names 1-9.
                    For nNO = 1 To 9
                        sTestName = masInvalidFileName(i).Substring(0, masInvalidFileName(i).Length - 1) & nNO.ToString
                        If String.Compare(sFileName, sTestName, True) = 0 Then
                            Return "_" & sFileName
                        End If
                    Next
                Else
                    If String.Compare(sFileName, masInvalidFileName(i), True) = 0 Then
                        Return "_" & sFileName
                    End If
                End If
            Next

            Return sFileName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Name: ConvertStringToDouble
    '-----------------------------------------------------------------------------
    Public Function ConvertStringToDouble(ByVal sValue As String) As Double
        Dim sPath As String = String.Empty
        Try
            Dim oProvider As System.Globalization.CultureInfo

            oProvider = New System.Globalization.CultureInfo("en-US", False)

            Return Convert.ToDouble(sValue, oProvider.NumberFormat)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '-------------------------------------------------------------------------------
    'Name: FontDescription()
    'What: Returns the Font Description of an Font object
    '-------------------------------------------------------------------------------
    Public Function FontDescription(ByVal oFont As Font) As String
        Dim sPath As String = String.Empty
        Try
            Dim sDesc As String

            ' Math.Round to 0 digits rounds halves to the even number, so 10.5pt shows as 10pt and
            ' 11.5pt as 12pt; a full result looks like Name, 9pt, Bold, Italic, and underline and
            ' strikeout are not described.
            sDesc = oFont.Name & ", " & Math.Round(oFont.Size, 0) & "pt"

            If oFont.Bold Then
                sDesc = sDesc & ", Bold"
            End If

            If oFont.Italic Then
                sDesc = sDesc & ", Italic"
            End If

            Return sDesc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function


    ' Rectangle type '
    Private Structure TypeRect
        ''' <summary>
        ''' Four Integers laid out in the order Left, Top, Right, Bottom, the shape that
        ''' GetWindowRect and GetClientRect fill; Width and Height are computed from the opposite
        ''' edges.
        ''' </summary>
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
        Public Function Width() As Integer
            Return Right - Left
        End Function
        Public Function Height() As Integer
            Return Bottom - Top
        End Function
    End Structure

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: CenterWindow
    ' What: Center one window over another eather as a child or not
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub CenterWindow(ByVal nWndToCenter As System.IntPtr, ByVal nWndCenterOn As System.IntPtr, ByVal bChildParent As Boolean)

        ' Centers nWndToCenter on nWndCenterOn. With bChildParent, the parent's client rectangle
        ' is used, whose Left and Top are 0, so the position is in the parent's client coordinates
        ' as a child window needs; otherwise the parent's screen rectangle gives screen
        ' coordinates. A zero handle for either window makes it return without doing anything.
        Dim sPath As String = String.Empty
        Try
            Dim tRect As TypeRect
            Dim tRectParent As TypeRect
            Dim tRectDialog As TypeRect
            Dim pRect As IntPtr

            Dim nLeft As Integer
            Dim nTop As Integer

            'Verify that we have a handle '
            If nWndToCenter.ToInt32() = 0 Or nWndCenterOn.ToInt32() = 0 Then
                Exit Sub
            End If

            ' One unmanaged buffer the size of a TypeRect is reused for both rectangle queries and
            ' freed before the window is moved.
            pRect = Marshal.AllocCoTaskMem(Len(tRect))
            Marshal.StructureToPtr(tRect, pRect, False)

            '  Get the rect of the parent window '
            If bChildParent Then
                GetClientRectAPI(nWndCenterOn.ToInt32(), pRect)
            Else
                GetWindowRectAPI(nWndCenterOn.ToInt32(), pRect)
            End If

            tRectParent = CType(Marshal.PtrToStructure(pRect, GetType(TypeRect)), TypeRect)
            Marshal.StructureToPtr(tRectDialog, pRect, True)

            GetWindowRectAPI(nWndToCenter.ToInt32(), pRect)
            tRectDialog = CType(Marshal.PtrToStructure(pRect, GetType(TypeRect)), TypeRect)

            Marshal.FreeCoTaskMem(pRect)

            ' Calculate the center position of the dialog '
            nLeft = CInt((tRectParent.Left + tRectParent.Right) / 2 - tRectDialog.Width() / 2)
            ' For example, parent Left 100 and Right 500 with a dialog 200 wide give (100 + 500) /
            ' 2 - 200 / 2 = 200, and CInt rounds a .5 result to the even integer. In the
            ' SetWindowPos call, SWP_NOZORDER makes it ignore the insert-after handle and
            ' SWP_NOSIZE the -1 width and height, so only the position changes, while
            ' SWP_NOACTIVATE leaves activation where it is.
            nTop = CInt((tRectParent.Top + tRectParent.Bottom) / 2 - tRectDialog.Height() / 2)

            ' Put the dialog in the center of the parent '
            SetWindowPosAPI(nWndToCenter.ToInt32(), nWndCenterOn.ToInt32(), nLeft, nTop, -1, -1, SWP_NOSIZE Or SWP_NOACTIVATE Or SWP_NOZORDER)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try

    End Sub


    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: MoveToLeftOfFL
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub MoveToLeftOfFL(ByVal nFLHandle As IntPtr, ByVal nRightFormHandle As IntPtr)

        Dim sPath As String = String.Empty
        Try


            Dim FL As TypeRect
            Dim frm As TypeRect
            Dim nL As Integer
            Dim nT As Integer
            Dim pRect As IntPtr

            ' Reads both windows' screen rectangles. Only when the first window's right edge lies
            ' past the second window's left edge does it move the second window so its left edge
            ' sits 5 pixels right of the first, keeping its top. For example, a first Right of 400
            ' and a second Left of 350 give a new left of 405, while a second Left of 420 leaves
            ' it in place.
            If nRightFormHandle.ToInt32() = 0 OrElse nFLHandle.ToInt32() = 0 Then Exit Sub

            pRect = Marshal.AllocCoTaskMem(Len(FL))

            GetWindowRectAPI(nFLHandle.ToInt32(), pRect)
            FL = CType(Marshal.PtrToStructure(pRect, GetType(TypeRect)), TypeRect)
            ' TypeRect has no reference fields, so DestroyStructure has nothing to release and the
            ' buffer stays usable for the second read.
            Marshal.DestroyStructure(pRect, GetType(TypeRect))

            GetWindowRectAPI(nRightFormHandle.ToInt32(), pRect)
            frm = CType(Marshal.PtrToStructure(pRect, GetType(TypeRect)), TypeRect)
            Marshal.FreeCoTaskMem(pRect)

            ' window must move '
            If FL.Right > frm.Left Then
                nL = FL.Right + 5
                nT = frm.Top

                SetWindowPosAPI(nRightFormHandle.ToInt32(), nFLHandle.ToInt32(), nL, nT, -1, -1, SWP_NOSIZE Or SWP_NOACTIVATE Or SWP_NOZORDER)
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try

    End Sub


    ' Gender functions and windows class '
    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: EnableWindow
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub EnableWindow(ByVal nWnd As IntPtr, ByVal bEnable As Boolean)

        Dim sPath As String = String.Empty
        Try
            ' CInt(True) is -1 and CInt(False) is 0, and the API treats any non-zero value as a
            ' request to enable.
            EnableWindowAPI(nWnd.ToInt32(), CInt(bEnable))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetParent
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetParent(ByVal nWnd As IntPtr) As IntPtr

        Dim sPath As String = String.Empty
        Try
            ' The returned Integer handle is wrapped as an IntPtr, so a window without a parent
            ' gives IntPtr.Zero.
            Return New IntPtr(GetParentAPI(nWnd.ToInt32()))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: SetParent
    ' What: Set the window nWndParent as the parent of the child window nWndChild
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub SetParent(ByVal nWndChild As IntPtr, ByVal nWndParent As IntPtr)

        Dim sPath As String = String.Empty
        Try
            SetParentAPI(nWndChild.ToInt32(), nWndParent.ToInt32())
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub


    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: MakeChildWindow
    ' What: Make a child window
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub MakeChildWindow(ByVal oFrm As Form, ByVal nWndParent As IntPtr)


        Dim sPath As String = String.Empty
        Try
            Dim nStyle As Integer
            Dim nOldStyle As Integer

            ' Re-parents first, then adds WS_CHILD to the form's style word; the style write is
            ' skipped when the bit is already set, and no other bit is touched, so an existing
            ' caption or border stays.
            SetParent(oFrm.Handle, nWndParent)

            nOldStyle = GetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE)
            nStyle = nOldStyle Or WS_CHILD

            If nOldStyle = nStyle Then Return 'If no changes then exit

            'Else set it
            SetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE, nStyle)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: ShowTitleBar
    ' What: Hide/Show the caption on a window
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub ShowTitleBar(ByVal oFrm As Form, ByVal bShow As Boolean)

        Dim sPath As String = String.Empty
        Try
            Dim nStyle As Integer
            Dim nOldStyle As Integer
            Dim nCaptionStyle As Integer
            Dim po As Point
            Dim si As Size

            po = oFrm.Location
            si = oFrm.Size

            ' The caption-related bits are the border, dialog frame, system menu and the minimize
            ' and maximize boxes. Showing ORs them into the style word and hiding masks them out
            ' with And Not, leaving every other bit as it was; for example, hiding on a style with
            ' only WS_BORDER and WS_VISIBLE leaves just WS_VISIBLE.
            nCaptionStyle = WS_BORDER Or WS_DLGFRAME Or WS_SYSMENU Or WS_MINIMIZEBOX Or WS_MAXIMIZEBOX

            nOldStyle = GetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE)

            If bShow = True Then
                nStyle = nOldStyle Or nCaptionStyle
            Else
                nStyle = nOldStyle And Not nCaptionStyle
            End If

            ' Returning when the style is unchanged skips the frame recalculation and repaint
            ' below.
            If nOldStyle = nStyle Then Return 'If no changes then exit

            SetWindowLongAPI(oFrm.Handle.ToInt32(), GWL_STYLE, nStyle)

            ' nCaptionStyle is reused for SetWindowPos flags: SWP_FRAMECHANGED makes the window
            ' recompute its non-client area so the new style appears, while NOSIZE, NOMOVE and
            ' NOZORDER keep its bounds and order, so the location and size passed are ignored.
            ' Refresh then repaints the form.
            nCaptionStyle = SWP_NOSIZE Or SWP_NOMOVE Or SWP_NOZORDER Or SWP_FRAMECHANGED
            SetWindowPosAPI(oFrm.Handle.ToInt32(), 0, po.X, po.Y, si.Width, si.Height, nCaptionStyle)
            oFrm.Refresh()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: IsWindowVisible
    ' What: Test weather a window is visible
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function IsWindowVisible(ByVal nWnd As IntPtr) As Boolean

        Dim sPath As String = String.Empty
        Try
            ' The API returns non-zero when the window and its parents have the visible style.
            Return IsWindowVisibleAPI(nWnd.ToInt32()) <> 0
        Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
            ' Without user32 (Mono on Linux): a window is visible when it is a visible form or control of this process.
            Dim oControl As Control = Control.FromHandle(nWnd)
            ' Control.FromHandle returns Nothing for a handle that no control in this process
            ' owns, which gives False.
            Return oControl IsNot Nothing AndAlso oControl.Visible
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetDesktopWindow
    ' What: Returns the handle of the desktop window
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetDesktopWindow() As IntPtr

        Dim sPath As String = String.Empty
        Try
            Return New IntPtr(GetDesktopWindowAPI())
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: FindString
    ' What: Finds an array-index given a string-value
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function FindString(ByVal asValues() As String, ByVal sValue As String, ByVal bIgnoreCase As Boolean) As Integer

        Dim sPath As String = String.Empty
        Try
            Dim nCount As Integer

            'Find the current row
            For nCount = 0 To asValues.Length - 1
                ' Returns the index of the first equal element, or -1 when none matches; with
                ' bIgnoreCase, searching {"A", "b"} for a returns 0. String.Compare treats two
                ' Nothing values as equal, so a Nothing element matches a Nothing sValue.
                If String.Compare(asValues(nCount), sValue, bIgnoreCase) = 0 Then
                    Return nCount
                End If
            Next

            Return -1

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: CanTextConvertToRealNumber
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CanTextConvertToRealNumber(ByVal sNumber As String, ByVal nLen As Integer) As Boolean
        Dim sPath As String = String.Empty
        Try
            Dim chActual As Char
            Dim chPeriod As Char

            chPeriod = "."c

            ' Checks only the first nLen characters, each of which must be a digit or a period.
            ' Periods are not counted and signs are not accepted, so 1.2.3 passes and -1 fails.
            ' sNumber must have at least one character, because its first character is read before
            ' the loop, and nLen must not exceed its length.
            chActual = sNumber(0)

            chActual.Equals(chPeriod)


            For i = 0 To nLen - 1
                chActual = sNumber(i)

                If (Char.IsDigit(sNumber(i)) = False And chActual.Equals(chPeriod) = False) Then
                    Return False

                End If
            Next

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function


    Public Function CanTextConvertToWholeNumber(ByVal sNumber As String, ByVal nLen As Integer) As Boolean
        Dim sPath As String = String.Empty
        Try
            ' True when the first nLen characters are all digits, so nLen 0 gives True for any
            ' string. A sign, space or group separator gives False, and Char.IsDigit also accepts
            ' decimal digits from other scripts.
            For i = 0 To nLen - 1
                If Char.IsDigit(sNumber(i)) = False Then
                    Return False
                End If
            Next

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: InstallPath
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function InstallPath(ByVal sProduct As String) As String

        Dim sPath As String = String.Empty
        Try
            Dim argRoot As RegistryKey
            Dim sRoot As String

            Dim sDirectory As String

            ' Looks up sProduct.exe under the App Paths key in HKLM, read-only, and returns its
            ' Path value only if that folder really contains sProduct.exe. A missing key, an empty
            ' Path or a missing file all give an empty string; for example, sProduct X with Path
            ' C:\Tools returns C:\Tools only when C:\Tools\X.exe exists.
            sRoot = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & sProduct & ".exe"

            argRoot = Registry.LocalMachine.OpenSubKey(sRoot, False)

            If argRoot Is Nothing Then
                Return ""
            End If

            ' GetValue falls back to an empty string when the key has no Path value, so CStr
            ' always receives a value.
            sDirectory = CStr(argRoot.GetValue("Path", ""))
            If sDirectory.Length <= 0 Then
                Return ""
            ElseIf IO.File.Exists(sDirectory & "\" & sProduct & ".exe") = False Then
                Return ""
            End If

            Return sDirectory
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetWinDir
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetWinDir() As String
        Dim sPath As String = String.Empty
        Try
            Dim sDirectory As String

            ' Reads the windir environment variable and makes sure it ends with a backslash, so
            ' callers can append a file name directly; when the variable is unset, Environ gives
            ' an empty string and the result is a lone backslash.
            sDirectory = Environ("windir").Trim

            If Right(sDirectory, 1) <> "\" Then
                sDirectory = sDirectory & "\"
            End If

            Return sDirectory
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: MakeWorkday
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function MakeWorkday(ByVal dDate As DateTime, ByVal bBackward As Boolean) As DateTime
        Dim sPath As String = String.Empty
        Try
            ' Moves a weekend date one day at a time to the next weekday, or to the previous one
            ' when bBackward is set, keeping the time of day; weekdays come back unchanged. A
            ' Saturday gives the following Monday going forward and the preceding Friday going
            ' backward, and holidays are not considered.
            Dim nDir As Integer

            If (bBackward = True) Then
                nDir = -1
            Else
                nDir = 1
            End If

            While dDate.DayOfWeek = DayOfWeek.Saturday Or dDate.DayOfWeek = DayOfWeek.Sunday
                dDate = dDate.AddDays(nDir)
            End While

            Return dDate
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetNumWorkingDays
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetNumWorkingDays(ByVal dStartDate As DateTime, ByVal dEndDate As DateTime) As Integer

        Dim sPath As String = String.Empty
        Try
            Dim nDays As Integer

            Dim dTmpDate As DateTime

            nDays = 0

            dTmpDate = dStartDate
            ' Counts Monday-to-Friday days from dStartDate inclusive to dEndDate exclusive by
            ' stepping whole days: Monday to the next Monday gives 5, Monday to Friday gives 4,
            ' and an end at or before the start gives 0. Each step keeps the start's time of day,
            ' so that time decides whether the final partial day is counted.
            While dTmpDate < dEndDate
                If dTmpDate.DayOfWeek <> DayOfWeek.Saturday And dTmpDate.DayOfWeek <> DayOfWeek.Sunday Then
                    nDays = nDays + 1
                End If

                dTmpDate = dTmpDate.AddDays(1)
            End While

            Return nDays
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: ForceGC
    ' What: For benchmark reasons
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub ForceGC()
        Dim sPath As String = String.Empty
        Try
            ' Collects, then waits for the finalizers queued by that collection; objects those
            ' finalizers release are reclaimed only by a later collection.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: ConvertMousePointerToCursor
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function ConvertMousePointerToCursor(ByVal nPointer As EldeLin.enuMousePointers) As Cursor

        Dim sPath As String = String.Empty
        Try
            Dim oMousePointer As Cursor
            ' Maps each value to the closest standard cursor; enuCustom has no cursor of its own
            ' here and, like any value not listed, gets Cursors.Default.
            Select Case nPointer
                Case EldeLin.enuMousePointers.enuArrow
                    oMousePointer = Cursors.Arrow
                Case EldeLin.enuMousePointers.enuArrowHourGlass
                    oMousePointer = Cursors.AppStarting
                Case EldeLin.enuMousePointers.enuArrowQuestion
                    oMousePointer = Cursors.Help
                Case EldeLin.enuMousePointers.enuCrossHair
                    oMousePointer = Cursors.Cross
                Case EldeLin.enuMousePointers.enuCustom
                    oMousePointer = Cursors.Default
                Case EldeLin.enuMousePointers.enuDefault
                    oMousePointer = Cursors.Default
                Case EldeLin.enuMousePointers.enuHourGlass
                    oMousePointer = Cursors.WaitCursor
                Case EldeLin.enuMousePointers.enuUpArrow
                    oMousePointer = Cursors.UpArrow 'UpArrow
                Case EldeLin.enuMousePointers.enuIBeam
                    oMousePointer = Cursors.IBeam 'Beam
                Case EldeLin.enuMousePointers.enuNoDrop
                    oMousePointer = Cursors.No
                Case EldeLin.enuMousePointers.enuSizeAll
                    oMousePointer = Cursors.SizeAll
                Case EldeLin.enuMousePointers.enuSizeNESW
                    oMousePointer = Cursors.SizeNESW
                Case EldeLin.enuMousePointers.enuSizeNS
                    oMousePointer = Cursors.SizeNS
                Case EldeLin.enuMousePointers.enuSizeNWSE
                    oMousePointer = Cursors.SizeNWSE
                Case EldeLin.enuMousePointers.enuSizeWE
                    oMousePointer = Cursors.SizeWE
                Case Else
                    oMousePointer = Cursors.Default
            End Select

            Return oMousePointer
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetLastModifiedDate
    ' What: Find the most recent update of one of the specified files
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetLastModifiedDate(ByVal asFiles() As String) As Date
        Dim sPath As String = String.Empty
        Try
            Dim dateLastWriteTime As DateTime
            Dim dateLastWriteTime2 As DateTime
            Dim i As Integer

            ' Starts from a fixed floor date and keeps the latest last-write time among the listed
            ' files, skipping empty entries; an empty array, or files none of which are newer,
            ' return the floor itself. For a path that does not exist, GetLastWriteTime reports a
            ' time far below the floor, so such a file never raises the result, and each entry
            ' must not be Nothing because its Length is read.
            dateLastWriteTime = #1/1/1970#
            For i = 0 To asFiles.Length - 1
                If asFiles(i).Length <> 0 Then
                    dateLastWriteTime2 = IO.File.GetLastWriteTime(asFiles(i))

                    If dateLastWriteTime2 > dateLastWriteTime Then
                        dateLastWriteTime = dateLastWriteTime2
                    End If
                End If
            Next

            Return dateLastWriteTime
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: CalculateHash
    ' What: Calculates a combined (but equal for the same items) hashcode for the items in the supplied array
    '       Empty arrays hash to 0.
    '       Note: This function depends on the items String implementation of .GetHashCode to be equal for equal strings
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalculateHash(ByVal asValues() As String) As Integer
        Dim i As Integer
        Dim sCombined As String

        Dim sPath As String = String.Empty
        Try
            ' Joins the items, each preceded by a semicolon, and hashes that one string, so {a, b}
            ' hashes ;a;b. sCombined starts as Nothing, which the & operator treats as empty, and
            ' Nothing items add only their separator.
            If asValues Is Nothing OrElse asValues.Length = 0 Then
                Return 0
            End If

            'Combine all strings to a large string:
            For i = 0 To asValues.Length - 1
                sCombined = sCombined & ";" & asValues(i)
            Next

            'And then use .Net to hash the large string !
            Return sCombined.GetHashCode
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: GetEXEPathFromRegistry
    ' What: Look up the folder of an EXE under the App Paths key in HKLM.
    '       If the key is not found, return an empty string.
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function GetEXEPathFromRegistry(ByVal exeName As String) As String

        Dim sPath As String = String.Empty
        Try
            ' Unlike InstallPath, it does not check the folder for the executable. A missing key
            ' gives an empty string, while a key without a Path value gives Nothing from GetValue.
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(String.Format("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\{0}.exe", exeName))

            If key Is Nothing Then
                Return String.Empty
            Else
                Return DirectCast(key.GetValue("Path"), String)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try

    End Function

    '================================================================================================================================
    '
    '   R e n a m e F i l e
    '========================================================================================================================
    'Purpose: Rename a file.
    '========================================================================================================================
    Public Sub RenameFile(ByVal sOldPath As String, ByVal sNewPath As String, ByVal nNumTrials As Integer)

        Dim sPath As String = String.Empty
        Try
            ' Moves sOldPath to sNewPath, replacing any existing target, for at most nNumTrials
            ' attempts with half a second between them.
            Dim nTrial As Integer

            nTrial = 0
            Do
                Try
                    ' The existing target is deleted first because RenameFile and MoveFile, when
                    ' called without an overwrite argument, fail if the destination exists.
                    If My.Computer.FileSystem.FileExists(sNewPath) Then
                        My.Computer.FileSystem.DeleteFile(sNewPath)
                    End If

                    'Use RenameFile if both files are in the same directory, use MoveFile if the files are in different directories.
                    'Note, in VB6 Name.RenameFile would not work for files in different folders.

                    Dim sFolder As String = System.IO.Path.GetDirectoryName(sOldPath)

                    ' The folders are compared ignoring case. My.Computer.FileSystem.RenameFile
                    ' takes only a new name, not a path, so the file name is split out, while
                    ' MoveFile takes the full destination and can cross folders.
                    If String.Compare(System.IO.Path.GetDirectoryName(sNewPath), sFolder, True) = 0 Then
                        Dim sFileName As String = System.IO.Path.GetFileName(sNewPath)
                        My.Computer.FileSystem.RenameFile(sOldPath, sFileName)
                    Else
                        My.Computer.FileSystem.MoveFile(sOldPath, sNewPath)
                    End If

                    ' A file still left at the old path after the move is logged and deleted, so
                    ' on success only sNewPath remains.
                    If My.Computer.FileSystem.FileExists(sOldPath) Then
                        Log(String.Format("RenameFile: The file {0} should not exist after renaming it to {1}. Deleting it manually.", sOldPath, sNewPath))
                        My.Computer.FileSystem.DeleteFile(sOldPath)
                    End If

                    Exit Do
                Catch ex As IO.IOException
                    ' Only a FileNotFoundException, or an IOException whose message contains FILE
                    ' ALREADY EXISTS in any case, is retried, so this test depends on the message
                    ' wording. With nNumTrials 3, the first two such failures log and sleep 500 ms
                    ' and the third throws; nNumTrials of 1 or less throws on the first. Any other
                    ' IOException is wrapped at once with both paths and the trial count, and
                    ' other exception types are not caught here.
                    If TypeOf ex Is IO.FileNotFoundException OrElse ex.Message.ToUpper.IndexOf("FILE ALREADY EXISTS") >= 0 Then
                        nTrial = nTrial + 1

                        If nTrial >= nNumTrials Then
                            Throw New Exception(String.Format("Rename failed - {0} {1}->{2}, NumTrials={3}", ex.Message, sOldPath, sNewPath, nNumTrials), ex)
                        End If

                        Log(String.Format("Rename failed: The file {0} already exists after deleting it. Re-trying ({1})...", sNewPath, nTrial))
                        Threading.Thread.Sleep(500)
                    Else
                        Throw New Exception(String.Format("Rename failed - {0} {1}->{2}, NumTrials={3}", ex.Message, sOldPath, sNewPath, nNumTrials), ex)
                    End If
                End Try
            Loop

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            ' The wrapped exceptions thrown above arrive here; they are logged and swallowed only
            ' if the filter accepts them, otherwise they reach the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Sub


    '==================================================================================================================================================
    ' I s T h e r e A n o t h e r I n s t a n c e S t a r t e d ?
    ' Us the Processes to find out if there is another instance
    ' of this program already running
    '==================================================================================================================================================
    Public Function AnotherInstanceIsRunning() As Boolean
        Dim sPath As String = String.Empty
        Try
            ' GetProcessesByName includes the current process, so more than one match means
            ' another process with the same process name is running; the name carries no folder,
            ' so a different program with the same executable name also counts.
            AnotherInstanceIsRunning = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------
    ' Name: DisposeTimer
    ' What: When using a timer running on a thread-pool thread, using the argless Dispose call
    '       can cause the timer callback to run during the Dispose, causing it to call timer.Dispose
    '       recursively. The dispose method issued by the inner 'recursive' call will see it is
    '       already being disposed, and return immediately, and then (very quickly) the stack
    '       will unwind back to the first Dispose call, which will deadlock in
    '       System.Threading.TimerBase.Dispose. The reason is that the unwinding of the
    '       cancelation deadlocks with the blocking inside the dispose call.
    '       
    '       The problem can be solved by never disposing the timer on a thread from the thread pool:
    '       If you create your own timer in unmanaged code or on an unmanaged thread, it should be 
    '       executed in the default appdomain to prevent any appdomain being disposed before the cancelation
    '       has run fully.
    '------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function DisposeTimer(ByVal sName As String, ByVal timer As System.Threading.Timer, ByVal timeout As Integer) As Boolean

        Dim sPath As String = String.Empty
        Try
            ' Dispose(WaitHandle) signals the event once the timer is disposed and any callback
            ' already running has finished. Waiting up to timeout milliseconds returns True when
            ' that happens in time; otherwise it returns False and writes a log line tagged with
            ' sName. A timeout of Timeout.Infinite (-1) waits without limit.
            Dim are As New Threading.AutoResetEvent(False)
            timer.Dispose(are)

            If Not are.WaitOne(timeout, False) Then
                Log("{0}: Dispose timer timeout.", sName)
                Return False
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
        End Try
    End Function

#Region "App Launcher"
    ''' <summary>
    ''' Pairs an arbitrary payload with display text. ToString returns sCaption, which list and
    ''' combo boxes show for an item when no display member is set, so the control shows the caption
    ''' while oData travels with the selected item.
    ''' </summary>
    <Guid("1EB280C5-2670-4ADB-A808-11ECFA82CC96")> _
    Public Structure ListItem
        Public oData As Object
        Public sCaption As String

        Public Sub New(ByVal oData As Object, ByVal sCaption As String)
            Me.oData = oData
            Me.sCaption = sCaption
        End Sub

        Public Overrides Function ToString() As String
            Dim sPath As String = String.Empty
            Try
                Return sCaption
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sPath, False)
            End Try
        End Function
    End Structure

#End Region

End Module
