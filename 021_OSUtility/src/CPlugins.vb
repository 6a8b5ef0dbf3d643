' Reads data-service settings from Components.ini files kept in the Database folder and in each
' subfolder of PLUGINS under AppPath, and exposes them to COM clients. GetDataServiceIDs builds
' the list of service IDs from the "Number Services" count and the SRV_n keys in the General
' section of each file. The property getters and GetDataSettings look up single values:
' GetServicePath finds the INI whose section named after the service ID has a non-empty Name, and
' one of three GetServiceProperty overloads, picked by the type of the default, converts the text.
' The path of the last INI searched is cached in m_sSelectedServPath and shared by every lookup,
' so repeated queries for one service usually skip the folder scan. Public members log exceptions
' accepted by the native-exception filter and then return without rethrowing.
Imports System.Runtime.InteropServices
''' <summary>
''' The first GUID is the COM class ID and the second the interface ID; changing either breaks COM
''' clients registered against the current values.
''' </summary>
<ComClass("D3CF166C-7A39-4365-ADA3-AB64CC6BD5BD", _
 "67AF47EC-65B6-4F16-9587-1F31A529E9CB")> _
Public Class CPlugins
    ''' <summary>
    ''' GetServicePath spells "Components.ini" out itself, so this constant only affects
    ''' GetServices.
    ''' </summary>
    Private Const COMPONENT_INI_FILE As String = "Components.ini"
    Private Const INI_SECT_COMPONENTS As String = "General"
    ''' <summary>
    ''' Full path of the INI that last matched a service ID. During a search it is overwritten with
    ''' each candidate, so after an unsuccessful search it holds the last path tried, which the next
    ''' lookup checks first.
    ''' </summary>
    Private m_sSelectedServPath As String

    ''' <summary>
    ''' Fills every output in the order shown, each through its own path lookup; after the first
    ''' lookup succeeds the rest hit the cache. If an exception is trapped part way, outputs
    ''' assigned before it keep their new values and later ones keep what the caller passed in.
    ''' </summary>
    Public Sub GetDataSettings(ByVal sServiceID As String, ByRef sName As String, ByRef bIntraday As Boolean, ByRef bEndOfDay As Boolean, ByRef sObjectEOD As String, ByRef sObjectRT As String, ByRef bDisablePassword As Boolean, ByRef nFuturesIndex As Integer)
        Dim nativeErrMsg As String = String.Empty
        ' The filter runs before the handler and fills nativeErrMsg through its ByRef argument;
        ' exceptions it rejects are not caught here and reach the caller.
        Try
            sName = GetServiceProperty(sServiceID, "Name", "")
            ' Passing False selects the Boolean overload of GetServiceProperty, as the literal 0
            ' selects the Integer one for FuturesIndex and "" the String one.
            bIntraday = GetServiceProperty(sServiceID, "Intraday", False)
            bEndOfDay = GetServiceProperty(sServiceID, "EndOfDay", False)
            sObjectEOD = GetServiceProperty(sServiceID, "ObjectEOD", "")
            sObjectRT = GetServiceProperty(sServiceID, "ObjectRT", "")
            bDisablePassword = GetServiceProperty(sServiceID, "DisablePassword", False)
            nFuturesIndex = GetServiceProperty(sServiceID, "FuturesIndex", 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
            'Silently trap errors.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' COM creation needs a public parameterless constructor; there is no state to set up because
    ''' the path cache starts empty.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing only when an exception is trapped. When no folder lists any service, Split
    ''' receives an empty string and returns a one-element array holding "".
    ''' </summary>
    Public Function GetDataServiceIDs() As String()
        Dim nativeErrMsg As String = String.Empty

        Try
            Dim sServIDs As String
            Dim sServIDs2 As String
            Dim pluginPath As String

            ' Database services come first and each non-empty plugin folder is appended after a
            ' comma. If the Database folder lists none, the first plugin list starts the string
            ' without a leading comma.
            sServIDs = GetServices(AppPath & "\Database\")
            pluginPath = AppPath & "\PLUGINS\"
            ' With the Directory attribute, Dir returns plain files as well as folders, which is
            ' why GetAttr is checked below. The Dir() call at the end of the loop continues this
            ' enumeration, so nothing called inside the loop may start a new Dir search;
            ' GetServicePath does, and must not be called here.
            sServIDs2 = Dir(pluginPath, FileAttribute.Directory)
            Do While Len(sServIDs2) > 0
                If sServIDs2 <> "." And sServIDs2 <> ".." Then
                    If (GetAttr(pluginPath & sServIDs2) And FileAttribute.Directory) = FileAttribute.Directory Then
                        Dim strGetService As String = GetServices(pluginPath & sServIDs2)
                        ' In Visual Basic a Nothing string compares equal to String.Empty, so
                        ' folders whose count is zero or missing are skipped.
                        If strGetService <> String.Empty Then
                            If Len(sServIDs) > 0 Then
                                ' Example: Database yields "A,B" and one plugin folder yields "C",
                                ' giving "A,B,C".
                                sServIDs = sServIDs & "," & strGetService
                            Else
                                sServIDs = strGetService
                            End If
                        End If
                    End If
                End If
                sServIDs2 = Dir()
            Loop

            ' Example: "A,B,C" becomes {"A","B","C"}. Duplicate IDs in several folders are kept as
            ' separate entries.
            Return Split(sServIDs, ",")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
            'Silently trap errors.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins SRV_0 through SRV_(count-1) from the General section of sPath\Components.ini with
    ''' commas. Returns Nothing when the count is zero or negative, because strResult is never
    ''' assigned.
    ''' </summary>
    Private Function GetServices(ByVal sPath As String) As String
        Dim nServices As Integer
        Dim strResult As String

        ' A count that is not a whole number makes CInt throw, and the exception travels up to the
        ' handler in GetDataServiceIDs.
        nServices = CInt(CIni.LoadStringFromIni(sPath & "\" & COMPONENT_INI_FILE, INI_SECT_COMPONENTS, "Number Services", "0"))

        For n As Integer = 0 To nServices - 1
            ' A missing SRV key reads as "", leaving an empty entry; for example, count 3 with
            ' only SRV_0 = "X" and SRV_2 = "Z" gives "X,,Z".
            Dim strGetSrv As String = CIni.LoadStringFromIni(sPath & "\" & COMPONENT_INI_FILE, INI_SECT_COMPONENTS, "SRV_" & CStr(n), "")
            If n = 0 Then
                strResult = strGetSrv
            Else
                strResult = strResult & "," & strGetSrv
            End If
        Next n

        Return strResult
    End Function

    ''' <summary>
    ''' Searches the cached path first, then Database\Components.ini, then Components.ini in each
    ''' PLUGINS subfolder in the order Dir returns them. A file matches only when the section named
    ''' sServiceID has a non-empty Name key. If nothing matches, the function returns Nothing, which
    ''' callers treat as not found because Len(Nothing) is 0.
    ''' </summary>
    Private Function GetServicePath(ByVal sServiceID As String) As String
        'Local declarations
        Dim pluginPath As String

        'Check if selectedServPath is filled and if so, if it contains this service ID.
        'In most cases this cached path will resolve the search.
        If Len(m_sSelectedServPath) > 0 Then
            'The serv Path cached by the variable may not be a valid path. This happens if the user
            'changes the Current directory and calls a Data function in our DLL. So check for the
            'Ini file existing is not enough, it has to contain this entry. If not, search for the
            'next path.
            If Len(CIni.LoadStringFromIni(m_sSelectedServPath, sServiceID, "Name", "")) > 0 Then
                ' Cache hit: no folder scan is needed.
                GetServicePath = m_sSelectedServPath
                Exit Function
            End If
        End If

        'First check in the Database path (mostly used by the high level drivers).
        m_sSelectedServPath = AppPath & "\Database\Components.ini"

        ' The cache is replaced before this test, so a Database match becomes the cached path for
        ' the next call.
        If Len(CIni.LoadStringFromIni(m_sSelectedServPath, sServiceID, "Name", "")) > 0 Then
            GetServicePath = m_sSelectedServPath
            Exit Function
        End If

        m_sSelectedServPath = AppPath & "\PLUGINS\"
        ' This Dir call restarts the shared directory enumeration, so calling this method from
        ' inside another Dir loop would break that loop.
        pluginPath = Dir(AppPath & "\PLUGINS\", FileAttribute.Directory)
        Do While Len(pluginPath) > 0
            'Skip some known subdirectories.
            If pluginPath <> "." And pluginPath <> ".." Then
                ' Plain files in PLUGINS also pass through here but fail the directory test below.
                m_sSelectedServPath = AppPath & "\PLUGINS\" & pluginPath
                'Determine that path is a directory.
                If (GetAttr(m_sSelectedServPath) And FileAttribute.Directory) = FileAttribute.Directory Then
                    m_sSelectedServPath = m_sSelectedServPath & "\Components.ini"
                    If Len(CIni.LoadStringFromIni(m_sSelectedServPath, sServiceID, "Name", "")) > 0 Then
                        'This serv path contains the Service ID. Exit the loop with a positive result.
                        GetServicePath = m_sSelectedServPath
                        ' Leaving the loop keeps the matching path in m_sSelectedServPath for
                        ' later lookups.
                        Exit Do
                    End If
                End If
            End If

            'Get next plugin subdirectory.
            pluginPath = Dir()
        Loop
    End Function

    ''' <summary>
    ''' String overload: returns the INI value, or sDefault when no file holds the service.
    ''' </summary>
    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal sDefault As String) As String
        'Local declarations
        Dim strGetSrvProp As String = GetServicePath(sServiceID)
        If Len(strGetSrvProp) > 0 Then
            GetServiceProperty = CIni.LoadStringFromIni(strGetSrvProp, sServiceID, sItem, sDefault)
        Else
            GetServiceProperty = sDefault
        End If
    End Function

    ''' <summary>
    ''' Boolean overload: CIni.LoadStringBooleanFromIni converts the text, with bDefault as the
    ''' fallback.
    ''' </summary>
    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        'Local declarations
        Dim sPath As String

        sPath = GetServicePath(sServiceID)
        If Len(sPath) > 0 Then
            GetServiceProperty = CIni.LoadStringBooleanFromIni(sPath, sServiceID, sItem, bDefault)
        Else
            GetServiceProperty = bDefault
        End If
    End Function

    ''' <summary>
    ''' Integer overload: the default is returned unless a file holds the service and its value
    ''' passes IsNumeric. For example, "7" gives 7 and "abc" gives nDefault. IsNumeric also accepts
    ''' "2.5", which CInt rounds to 2, and accepts very large numbers, for which CInt throws
    ''' OverflowException to the calling getter.
    ''' </summary>
    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal nDefault As Integer) As Integer
        'Local declarations
        Dim sPath As String
        Dim sValue As String

        GetServiceProperty = nDefault
        sPath = GetServicePath(sServiceID)
        If Len(sPath) > 0 Then
            ' The default is passed as text so that a missing key also passes IsNumeric and comes
            ' back as nDefault.
            sValue = CIni.LoadStringFromIni(sPath, sServiceID, sItem, nDefault.ToString)
            If IsNumeric(sValue) Then
                GetServiceProperty = CInt(sValue)
            End If
        End If
    End Function

    ''' <summary>
    ''' A parameterised read-only property keyed by service ID. A trapped exception leaves the
    ''' return value unassigned, so the getter returns Nothing.
    ''' </summary>
    Public ReadOnly Property Name(ByVal sServiceID As String) As String
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                Name = GetServiceProperty(sServiceID, "Name", "")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the service is not found or when an exception is trapped.
    ''' </summary>
    Public ReadOnly Property Intraday(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                Intraday = GetServiceProperty(sServiceID, "Intraday", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property EndOfDay(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                EndOfDay = GetServiceProperty(sServiceID, "EndOfDay", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads the BatchDownload key with the Boolean overload, so a service that is not found reads
    ''' as False.
    ''' </summary>
    Public ReadOnly Property BatchDownload(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                BatchDownload = GetServiceProperty(sServiceID, "BatchDownload", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property BatchDownloadSymbol(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                BatchDownloadSymbol = GetServiceProperty(sServiceID, "BatchDownloadSymbol", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ObjectEOD(ByVal sServiceID As String) As String
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                ObjectEOD = GetServiceProperty(sServiceID, "ObjectEOD", "")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ObjectRT(ByVal sServiceID As String) As String
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                ObjectRT = GetServiceProperty(sServiceID, "ObjectRT", "")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property LibraryRT(ByVal sServiceID As String) As String
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                ' The value comes from the INI key "Assembly", not from a key named LibraryRT.
                LibraryRT = GetServiceProperty(sServiceID, "Assembly", "")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ObjectBatchDownload(ByVal sServiceID As String) As String
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                ObjectBatchDownload = GetServiceProperty(sServiceID, "ObjectBatchDownload", "")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property DisablePassword(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                DisablePassword = GetServiceProperty(sServiceID, "DisablePassword", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the service is not found, when the value is not numeric, or when an exception
    ''' is trapped.
    ''' </summary>
    Public ReadOnly Property FuturesIndex(ByVal sServiceID As String) As Integer
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                FuturesIndex = GetServiceProperty(sServiceID, "FuturesIndex", 0)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ProvideContinuousConvertion(ByVal sServiceID As String) As Boolean
        Get
            Dim nativeErrMsg As String = String.Empty
            Try
                ' The INI key read here is "HasCONTConvertion", spelled as the existing INI files
                ' must use it.
                ProvideContinuousConvertion = GetServiceProperty(sServiceID, "HasCONTConvertion", False)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeErrMsg)
                'Silently trap errors.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + nativeErrMsg, False)
            End Try
        End Get
    End Property


End Class
