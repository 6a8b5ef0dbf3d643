' Keeps typed settings grouped by section and item, either only in memory or mirrored to a DAO
' (Jet) database table, and also offers shared helpers that read and write classic INI files
' through the Windows profile-string API. Init opens or adopts a database, GetTableRecordSet
' creates the table when it is absent and opens a sorted dynaset, and BuildDataList copies each
' row with a nonzero Type and a non-null value into the two-level cache mcolData. After that, the
' LoadData overloads read only the cache. SaveTypedData updates the cache first and then, when
' mbDatabase is set, finds or adds the matching row in mrsData. Bulk operations such as
' DeleteSection, CopySection and SwitchToDB change the table through SQL on moDB, then requery or
' rebuild so the recordset and the cache match the table again.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices

<Serializable()> _
<ComClass("E7C78272-FDCE-4471-88BB-2139117809D8", "10A78DD7-477C-4D16-9598-A25E5A4000B9")> _
Partial Public Class CIni
    Implements EldeLin.INSINI
    Implements EldeLin.INSDisplaySettings
    Implements IComparable
    Implements ISerializable
    Implements IDisposable

    ''' <summary>
    ''' Written as the DataString of the Default/Version row only when CreateINITable creates a new
    ''' table; existing tables keep whatever version text they already hold.
    ''' </summary>
    Public Const INI_VERSION As String = "2005 R1"
    ''' <summary>
    ''' Same section and item names as the literal version row that CreateINITable inserts.
    ''' </summary>
    Private Const DEFAULT_SECTION As String = "Default"
    Private Const DEFAULT_ITEM_VERSION As String = "Version"

    ''' <summary>
    ''' Numeric codes stored in the Type column of each row. BuildDataList and SaveTypedData both
    ''' map each code to exactly one Data* column, so renumbering a member would make existing
    ''' tables load values from the wrong column. Rows with code 0 are skipped on load, and
    ''' SaveTypedData's fallback writes such values to DataString.
    ''' </summary>
    Private Enum enuIniType
        enuIniNone = 0
        enuIniBoolean = 1
        enuIniDate = 2
        ''' <summary>
        ''' Byte, Integer and Long all use this code and are written through CInt into the DataLong
        ''' column, so after a reload they come back as that column's numeric type rather than the
        ''' type they were saved with.
        ''' </summary>
        enuIniLong = 3
        enuIniString = 4
        enuIniSingle = 5
        enuIniDouble = 6
        ''' <summary>
        ''' Decimal values go to the CURRENCY column under this code.
        ''' </summary>
        enuIniCurrency = 7
        enuIniBlob = 8
    End Enum

#Region "APIs"
    ''' <summary>
    ''' ANSI profile-string entry points declared with ByVal String buffers; in a VB Declare such a
    ''' string is marshalled so the native function can write into it, so a caller must pass a
    ''' string already filled to the size it reports in nSize.
    ''' </summary>
    Private Declare Function NativeGPPS Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function NativeWPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sNewValue As String, ByVal lpFileName As String) As Integer
    Private Declare Function NativeGetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function NativeWritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
#End Region

    ''' <summary>
    ''' Cache: section name mapped to a SortedList of item name to value, both levels
    ''' case-insensitive. The runtime type of each value decides its Type code when SwitchToDB
    ''' replays it, and which comparison CompareSections applies.
    ''' </summary>
    Private mcolData As SortedList(Of String, SortedList)
    ''' <summary>
    ''' True while a table is attached; SaveTypedData writes through to mrsData only then, and
    ''' CreateINITable and DropTable refuse to run without it.
    ''' </summary>
    Private mbDatabase As Boolean = False
    Private moDB As DAO.Database
    ''' <summary>
    ''' Sorted dynaset over msTable. SaveTypedData positions it with FindFirst, so it must be
    ''' requeried after any SQL that adds or removes rows, otherwise later saves search stale rows.
    ''' </summary>
    Private mrsData As DAO.Recordset
    Private msDatabasePath As String = ""
    Private msTable As String = ""
    Private moDBEngine As DAO.DBEngine
    ''' <summary>
    ''' Set when the connection came from the caller: Cleanup then drops the reference without
    ''' closing it, and SwitchToMemory and SwitchToDB return at once.
    ''' </summary>
    Private mbExternalDatabase As Boolean = False
    ''' <summary>
    ''' Kept so ConnectDB can reopen with the same password; assigned by Init on each Initialize.
    ''' </summary>
    Private msPassword As String = ""

    ''' <summary>
    ''' Shared across all instances: each cache lookup by LoadData or LoadTypedData adds one to
    ''' mnLoadCount, while mnSaveCount grows only for saves that reach the table.
    ''' </summary>
    Public Shared mnLoadCount As Long
    Public Shared mnSaveCount As Long

#Region "Constructors"
    ''' <summary>
    ''' Starts in memory with an empty cache; Initialize or SwitchToDB attach a table later.
    ''' </summary>
    Public Sub New()
        mcolData = New SortedList(Of String, SortedList)(StringComparer.CurrentCultureIgnoreCase)
    End Sub

    ''' <summary>
    ''' Opens or creates the database at sPath with no password and loads sTable into the cache,
    ''' creating the table if needed.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sTable As String)
        Me.New()
        Initialize(sPath, sTable)
    End Sub

    ''' <summary>
    ''' Same as the two-argument form, but the database is opened with sPassword.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)
        Me.New()
        Initialize(sPath, sTable, sPassword)
    End Sub

    ''' <summary>
    ''' Without oDB this opens sPath as the other overloads do, creating the file when missing.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As DAO.Database)
        Me.New()
        If oDB Is Nothing Then
            Initialize(sPath, sTable, sPassword)
        Else
            ' A supplied connection is adopted as external: Init takes its Name as the path, and
            ' Cleanup will not close it.
            Initialize(sPath, sTable, sPassword, oDB, Nothing)
        End If
    End Sub
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Rebuilds only the cache; no connection or recordset is restored and mbDatabase stays False,
    ''' so a deserialized instance works in memory only and its saves reach no table until
    ''' Initialize or SwitchToDB attaches one.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        moDBEngine = goDBEngine()
        moDB = Nothing
        mrsData = Nothing

        mcolData = CType(oData.GetValue("mcolData", GetType(SortedList(Of String, SortedList))), SortedList(Of String, SortedList))
    End Sub
    ''' <summary>
    ''' Writes only the cache; the database path, table name and password are not part of the
    ''' stream.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, Serializationformatter:=True)> Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        oData.AddValue("mcolData", mcolData, GetType(SortedList))
    End Sub
#End Region

#Region "Cleanup"
    ''' <summary>
    ''' Public entry to Cleanup, also called internally by Reload, DropTable and CopySection.
    ''' Cleanup leaves msDatabasePath, msTable and the mode flags untouched, which those callers
    ''' rely on to reopen the same table afterwards.
    ''' </summary>
    Public Sub Dispose() Implements EldeLin.INSINI.Dispose, IDisposable.Dispose
        Const PROC_NAME As String = "CIni.Dispose" : Dim sNative As String = ""

        Try
            Cleanup()
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Releases in dependency order, recordset before its database. An external database is only
    ''' dereferenced, not closed, since its owner still uses it. With mcolData set to Nothing,
    ''' LoadData calls fail and SaveTypedData does nothing until the next Init rebuilds the cache.
    ''' </summary>
    Private Sub Cleanup()
        If mrsData IsNot Nothing Then
            mrsData.Close()
            mrsData = Nothing
        End If
        If moDB IsNot Nothing Then
            If Not mbExternalDatabase Then
                moDB.Close()
            End If
            moDB = Nothing
        End If
        If mcolData IsNot Nothing Then
            mcolData.Clear()
            mcolData = Nothing
        End If
        moDBEngine = Nothing
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Reads one value from a classic INI file, growing the buffer by 50 characters until the
    ''' result fits. The API truncates an oversized value to nLen − 1 characters, so a return of
    ''' nLen − 1 or more means try again: a 60-character value gives 49 with a 50-character buffer,
    ''' then 60 with 100, and the loop stops.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Const PROC_NAME As String = "CIni.LoadStringFromIni" : Dim sNative As String = ""

        Try
            Dim nLen As Integer
            Dim nStrLen As Integer
            Dim sTemp As String

            Do
                nLen += 50
                ' Filled with NULs so CString can cut the text at the first terminator after the
                ' call.
                sTemp = New String(ChrW(0), nLen)
                nStrLen = GPPS(sSection, sItem, sDefault, sTemp, nLen, sPath)
            Loop While nStrLen >= nLen - 1

            ' Leading and trailing spaces of the stored value are removed as well.
            LoadStringFromIni = Trim(CString(sTemp))
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' True only when the stored text equals "True" ignoring case; any other text, such as "1" or
    ''' "yes", reads as False. A missing key falls back to bDefault, passed to the reader as the
    ''' text "True" or "False".
    ''' </summary>
    Public Shared Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Const PROC_NAME As String = "CIni.LoadStringBooleanFromIni"

        Dim sNative As String = ""

        Try
            LoadStringBooleanFromIni = CBool((StrComp(LoadStringFromIni(sPath, sSection, sItem, CStr(IIf(bDefault, "True", "False"))), "True", CompareMethod.Text) = 0))
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns each key of a section with its value in two passes: one call with a null item name
    ''' lists the keys, then one LoadStringFromIni call per key reads its value.
    ''' </summary>
    Public Shared Function LoadSectionFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sDefault As String) As SortedList
        Const PROC_NAME As String = "CIni.LoadSectionFromIni" : Dim sNative As String = ""

        Try
            Dim sTemp As String
            Dim nSize As Integer
            Dim nIndex As Integer
            Dim vItems() As String
            Dim oList As SortedList
            Dim nLen As Integer

            oList = New SortedList(New CaseInsensitiveComparer)
            Do
                nSize += 50
                sTemp = New String(ChrW(0), nSize)
                ' With a null item name the API writes the key names separated by NULs and ends
                ' with a double NUL; a truncated list returns nSize − 2, hence the looser loop
                ' test than in LoadStringFromIni.
                nLen = GPPS(sSection, vbNullString, sDefault, sTemp, nSize, sPath)
            Loop While nLen >= nSize - 2
            ' An empty or missing section returns an empty list rather than Nothing.
            If nLen = 0 Then
                LoadSectionFromIni = oList
                GoTo ExitHandler
            End If
            ' Drops the last key's terminator so Split yields no trailing empty entry: for keys A
            ' and BC the buffer is A\0BC\0\0 with a return of 5, Left keeps A\0BC, and Split gives
            ' the two keys.
            sTemp = Left(sTemp, nLen - 1)
            vItems = Split(sTemp, ChrW(0))

            For nIndex = 0 To vItems.GetLength(0) - 1
                ' The list compares keys case-insensitively, so two keys that differ only in case
                ' make Add throw a duplicate-key error.
                oList.Add(CStr(vItems(nIndex)), LoadStringFromIni(sPath, sSection, CStr(vItems(nIndex)), sDefault))
            Next nIndex

            LoadSectionFromIni = oList
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
ExitHandler:
    End Function

    ''' <summary>
    ''' Same parsing as LoadSectionFromIni, applied to the list of section names; the buffer grows
    ''' in 10000-character steps since the whole list comes back in one string.
    ''' </summary>
    Public Shared Function LoadSectionNamesFromIni(ByVal sPath As String) As List(Of String)
        Const PROC_NAME As String = "CIni.LoadSectionNamesFromIni"

        Dim sNative As String = ""

        Try
            Dim sTemp As String
            Dim nSize As Integer
            Dim nIndex As Integer
            Dim vItems() As String
            Dim oList As List(Of String)
            Dim nLen As Integer

            oList = New List(Of String)
            Do
                nSize += 10000
                sTemp = New String(ChrW(0), nSize)
                nLen = GetPrivateProfileSectionNames(sTemp, nSize, sPath)
            Loop While nLen >= nSize - 2
            ' A file with no sections gives an empty list rather than Nothing.
            If nLen = 0 Then
                LoadSectionNamesFromIni = oList
                GoTo ExitHandler
            End If
            sTemp = Left(sTemp, nLen - 1)
            vItems = Split(sTemp, ChrW(0))

            For nIndex = 0 To vItems.GetLength(0) - 1
                oList.Add(CStr(vItems(nIndex)))
            Next nIndex

            LoadSectionNamesFromIni = oList
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
ExitHandler:
    End Function

    ''' <summary>
    ''' Returns the text before the first NUL, or the whole string when it holds none.
    ''' </summary>
    Private Shared Function CString(ByVal sz As String) As String
        Dim nPos As Integer

        nPos = InStr(sz, ChrW(0))
        If nPos > 0 Then
            CString = Left(sz, nPos - 1)
        Else
            CString = sz
        End If
    End Function

    ''' <summary>
    ''' Writes one value; a zero return from the API is a failure, turned into an error whose
    ''' message names the file. Last error 5 gets an access-denied message that suggests a read-only
    ''' file. The raised error passes through the same catch filter as any other exception here.
    ''' </summary>
    Public Shared Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
        Const PROC_NAME As String = "CIni.SaveStringToIni" : Dim sNative As String = ""

        Try
            If WPPS(sSection, sItem, sValue, sPath) = 0 Then
                If Err.LastDllError = 5 Then
                    Err.Raise(-1, "CIni.SaveStringToIni", "Access denied!" & ControlChars.CrLf & ControlChars.CrLf & "Is the file " & sPath & " read-only?")
                Else
                    Err.Raise(-1, "CIni.SaveStringToIni", "Failed to save to " & sPath & " with error code " & Err.LastDllError & ".")
                End If
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a whole section with sData in one call, reporting failures as SaveStringToIni does.
    ''' Unlike the other helpers, the path is the last argument.
    ''' </summary>
    Public Shared Sub SaveSectionToIni(ByVal sSection As String, ByVal sData As String, ByVal sPath As String)
        Const PROC_NAME As String = "CIni.SaveSectionToIni" : Dim sNative As String = ""

        Try
            If WritePrivateProfileSection(sSection, sData, sPath) = 0 Then
                If Err.LastDllError = 5 Then
                    Err.Raise(-1, "CIni.SaveSectionToIni", "Access denied!" & ControlChars.CrLf & ControlChars.CrLf & "Is the file " & sPath & " read-only?")
                Else
                    Err.Raise(-1, "CIni.SaveSectionToIni", "Failed to save to " & sPath & " with error code " & Err.LastDllError & ".")
                End If
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the literal text "True" or "False", the form LoadStringBooleanFromIni compares
    ''' against.
    ''' </summary>
    Public Shared Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
        Const PROC_NAME As String = "CIni.SaveStringBooleanToIni" : Dim sNative As String = ""

        Try
            SaveStringToIni(sPath, sSection, sItem, CStr(IIf(bNewValue, "True", "False")))
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches from the table while keeping the cache, so later loads still see each value and
    ''' later saves change only memory. Does nothing for an external connection, whose lifetime
    ''' belongs to the caller.
    ''' </summary>
    Public Sub SwitchToMemory()
        Const PROC_NAME As String = "CIni.SwitchToMemory" : Dim sNative As String = ""

        Try
            If mbExternalDatabase Then
                Exit Sub
            End If

            If mrsData IsNot Nothing Then
                mrsData.Close()
            End If
            mrsData = Nothing
            If moDB IsNot Nothing Then
                moDB.Close()
            End If
            moDB = Nothing
            mbDatabase = False
            msDatabasePath = ""
            msTable = ""
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current cache into a table, replacing whatever the table held. The cache is set
    ''' aside first because DropTable and Initialize discard and rebuild mcolData; each saved entry
    ''' is then replayed through SaveTypedData with a Type code chosen from the value's runtime
    ''' type.
    ''' </summary>
    Public Sub SwitchToDB(ByVal sPath As String, ByVal sTable As String)
        Const PROC_NAME As String = "CIni.SwitchToDB" : Dim sNative As String = ""

        Try
            Dim nSection As Integer
            Dim nItem As Integer
            Dim colData As SortedList(Of String, SortedList)
            Dim oList As SortedList
            Dim sSection As String
            Dim sItem As String
            Dim eType As enuIniType
            Dim vData As Object

            If mbExternalDatabase Then
                Exit Sub
            End If

            colData = mcolData
            ' A fresh empty cache so nothing touches the set-aside copy while the table is
            ' reopened.
            mcolData = New SortedList(Of String, SortedList)(StringComparer.CurrentCultureIgnoreCase)

            ' ConnectDB opens sPath, creating the database if missing, and records the table name
            ' that DropTable then removes; DropTable also releases the recordset, connection and
            ' cache.
            ConnectDB(sPath, sTable)
            DropTable()

            If mbExternalDatabase Then
                Initialize(sPath, sTable, vbNullString, moDB, goDBEngine())
            Else
                ' Reopens the database and, since the table was just dropped, creates it with only
                ' the version row; BuildDataList then loads that row into the new cache.
                Initialize(sPath, sTable)
            End If

            For nSection = 0 To colData.Count - 1
                oList = colData.Item(colData.Keys(nSection))
                sSection = colData.Keys(nSection)
                For nItem = 0 To oList.Count - 1
                    sItem = CStr(oList.GetKey(nItem))
                    vData = oList.GetByIndex(nItem)
                    ' Exact type matches only: a Short, for example, matches no branch, gets code
                    ' 0 and is written to DataString, and BuildDataList skips code 0 rows on the
                    ' next load.
                    If vData.GetType.Equals(GetType(Single)) Then
                        eType = enuIniType.enuIniSingle
                    ElseIf vData.GetType.Equals(GetType(Boolean)) Then
                        eType = enuIniType.enuIniBoolean
                    ElseIf vData.GetType.Equals(GetType(Date)) Then
                        eType = enuIniType.enuIniDate
                    ElseIf vData.GetType.Equals(GetType(Byte)) Then
                        eType = enuIniType.enuIniLong
                    ElseIf vData.GetType.Equals(GetType(Int32)) Then
                        eType = enuIniType.enuIniLong
                    ElseIf vData.GetType.Equals(GetType(Long)) Then
                        eType = enuIniType.enuIniLong
                    ElseIf vData.GetType.Equals(GetType(String)) Then
                        eType = enuIniType.enuIniString
                    ElseIf vData.GetType.Equals(GetType(Double)) Then
                        eType = enuIniType.enuIniDouble
                    ElseIf vData.GetType.Equals(GetType(Decimal)) Then
                        eType = enuIniType.enuIniCurrency
                    ElseIf vData.GetType.Equals(GetType(Byte())) Then
                        eType = enuIniType.enuIniBlob
                    Else
                        eType = enuIniType.enuIniNone
                    End If
                    ' Entries not yet in the rebuilt cache are searched for in the table and
                    ' added; an entry already there, such as the version row, is found and edited
                    ' in place.
                    SaveTypedData(sSection, sItem, eType, vData)
                Next nItem
            Next nSection
            colData.Clear()
            colData = Nothing
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the database with the given password, retrying only on DAO error 3050, whose code is
    ''' read from the last four characters of the exception's HelpLink. Each 3050 failure waits 50
    ''' ms, and the sixth consecutive one is rethrown, so at most six attempts are made. Any other
    ''' error is rethrown at once.
    ''' </summary>
    Private Function DatabaseOpen(ByVal sDatabasePath As String, ByVal sPassword As String) As DAO.Database
        Dim nErrorCount As Integer
        Dim bInErrorState As Boolean

        Do
            Try
                Return moDBEngine.OpenDatabase(sDatabasePath, False, False, ";pwd=" & sPassword)
            Catch e As Exception
                EldeLin.modOTError.Log("CIni.OpenDatabase Exception: " & sDatabasePath)
                ' HelpLink must be longer than four characters and end in four digits before it is
                ' parsed, so a missing or short link is treated as some other error.
                If ((e.HelpLink IsNot Nothing) AndAlso (e.HelpLink.Length > 4) AndAlso (IsNumeric(Right(e.HelpLink, 4))) AndAlso (CType(Right(e.HelpLink, 4), Integer) = 3050)) Then
                    ' The counter is reset only on the first 3050 failure of this call, so
                    ' successive failures accumulate toward the limit.
                    If (Not bInErrorState) Then
                        bInErrorState = True
                        nErrorCount = 0
                    End If
                    EldeLin.modOTError.Log("CIni.OpenDatabase Exception: Error 3050, Retry... - " & " " & sDatabasePath)
                    nErrorCount += 1
                    Threading.Thread.Sleep(50)
                    If (nErrorCount > 5) Then
                        EldeLin.modOTError.Log("CIni.OpenDatabase Exception: Error 3050 Retried 5 times. - " & " " & sDatabasePath)
                        Throw e
                    End If
                Else
                    Throw e
                End If
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Opens with no password: Nothing concatenates as an empty string, so DatabaseOpen sends a
    ''' bare ";pwd=" connect string.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal sPath As String, ByVal sTable As String)
        Const PROC_NAME As String = "CIni.Initialize" : Dim sNative As String = ""

        Try
            Initialize(sPath, sTable, Nothing)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the database first when Dir finds nothing at sPath, using a fixed language and
    ''' code-page connect string, then closes it so Init opens it like any existing database. A
    ''' previously open connection is closed before the engine is replaced.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)
        Const PROC_NAME As String = "CIni.Initialize" : Dim sNative As String = ""

        Try
            If Dir(sPath) = vbNullString Then
                If moDB IsNot Nothing Then
                    moDB.Close()
                    moDB = Nothing
                End If
                moDBEngine = goDBEngine()
                moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
                moDB.Close()
                moDB = Nothing
            End If

            ' Init closes any connection still held and rebuilds the cache from the table.
            Init(sPath, sTable, sPassword, Nothing, Nothing)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Overloads Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As DAO.Database, ByVal oDBEngine As DAO.DBEngine)
        Const PROC_NAME As String = "CIni.Initialize" : Dim sNative As String = ""

        Try
            Init(sPath, sTable, sPassword, oDB, oDBEngine)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all Initialize overloads. The order matters: the connection is set before
    ''' GetTableRecordSet, which may create the table, and the recordset must exist before
    ''' BuildDataList walks it. mbDatabase is set before table creation because CreateINITable
    ''' refuses to run without it.
    ''' </summary>
    Private Sub Init(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As DAO.Database, ByVal oDBEngine As DAO.DBEngine)
        If oDBEngine Is Nothing Then
            moDBEngine = goDBEngine()
        Else
            moDBEngine = oDBEngine
        End If

        If moDB IsNot Nothing Then
            moDB.Close()
            moDB = Nothing
        End If
        ' Stored even when Nothing, in which case ConnectDB later opens without a password.
        msPassword = sPassword
        If oDB Is Nothing Then
            msDatabasePath = sPath
            moDB = DatabaseOpen(msDatabasePath, msPassword)
            mbExternalDatabase = False
        Else
            ' An adopted connection supplies its own path, which Reload and CopySection later
            ' reuse.
            msDatabasePath = oDB.Name
            moDB = oDB
            mbExternalDatabase = True
        End If
        msTable = sTable
        mbDatabase = True

        GetTableRecordSet()
        BuildDataList()
    End Sub

    ''' <summary>
    ''' Replaces the cache with the table's contents in one pass over mrsData. A row contributes
    ''' only when its Type is nonzero and the column that Type names holds a non-null value; other
    ''' rows stay in the table but are invisible to LoadData.
    ''' </summary>
    Private Sub BuildDataList()
        If mcolData IsNot Nothing Then
            mcolData.Clear()
            mcolData = Nothing
        End If
        mcolData = New SortedList(Of String, SortedList)(StringComparer.CurrentCultureIgnoreCase)

        Do While Not mrsData.EOF
            Dim eType As CIni.enuIniType
            Dim sSection As String
            Dim oList As SortedList
            Dim sItem As String
            Dim oData As Object

            ' Type decides which Data* column is read; a code above 8 reads nothing and the row is
            ' skipped.
            eType = CType(CType(mrsData.Fields.Item("Type").Value, Integer), CIni.enuIniType)
            If eType <> enuIniType.enuIniNone Then
                sSection = CStr(mrsData.Fields.Item("Section").Value)
                ' The section list is created on a section's first typed row before its value is
                ' checked, so a section whose rows all hold null values still appears in the cache
                ' with no items.
                If Not mcolData.ContainsKey(sSection) Then
                    oList = New SortedList(New CaseInsensitiveComparer)
                    mcolData.Add(sSection, oList)
                Else
                    oList = mcolData.Item(sSection)
                End If

                sItem = CStr(mrsData.Fields.Item("Item").Value)
                Select Case eType
                    Case enuIniType.enuIniBoolean
                        oData = mrsData.Fields.Item("DataBoolean").Value
                    Case enuIniType.enuIniDate
                        oData = mrsData.Fields.Item("DataDate").Value
                    Case enuIniType.enuIniLong
                        oData = mrsData.Fields.Item("DataLong").Value
                    Case enuIniType.enuIniString
                        oData = mrsData.Fields.Item("DataString").Value
                    Case enuIniType.enuIniSingle
                        oData = mrsData.Fields.Item("DataSingle").Value
                    Case enuIniType.enuIniDouble
                        oData = mrsData.Fields.Item("DataDouble").Value
                    Case enuIniType.enuIniCurrency
                        oData = mrsData.Fields.Item("DataCurrency").Value
                    Case enuIniType.enuIniBlob
                        oData = mrsData.Fields.Item("DataBlob").Value
                    Case Else
                        oData = Nothing
                End Select
                If (oData IsNot Nothing) AndAlso (Not IsDBNull(oData)) Then
                    oList.Add(sItem, oData)
                End If

            End If
            mrsData.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' Creates the table on first use, then opens a dynaset, an updatable recordset that supports
    ''' the FindFirst, Edit and AddNew calls SaveTypedData makes.
    ''' </summary>
    Private Sub GetTableRecordSet()
        Dim sSQL As String

        If Not TableExists(msTable) Then
            CreateINITable(msTable)
        End If

        sSQL = "SELECT * FROM [" & msTable & "] ORDER BY Section ASC, Item ASC"
        mrsData = moDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
    End Sub

    ''' <summary>
    ''' Used by SwitchToDB. For an owned connection it creates the database if missing, closes
    ''' whatever moDB held, including the just-created database, and reopens sPath with msPassword
    ''' when one is set. With an external connection it only sets mbDatabase, leaving path and table
    ''' unchanged.
    ''' </summary>
    Private Sub ConnectDB(ByVal sPath As String, ByVal sTable As String)
        If Not mbExternalDatabase Then
            If Dir(sPath) = vbNullString Then
                ' Requires moDBEngine to be set, which happens in Init and in the serialization
                ' constructor.
                moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            End If

            If moDB IsNot Nothing Then
                moDB.Close()
                moDB = Nothing
            End If

            If (msPassword IsNot Nothing) AndAlso (msPassword.Length > 0) Then
                moDB = moDBEngine.OpenDatabase(sPath, False, False, ";pwd=" & msPassword)
            Else
                moDB = moDBEngine.OpenDatabase(sPath, False, False, Nothing)
            End If

            msDatabasePath = sPath
            msTable = sTable
        End If
        mbDatabase = True
    End Sub

    ''' <summary>
    ''' Builds the fixed schema: one row per section and item, a Type code, an optional description,
    ''' one nullable column per supported type, and a composite primary key on Section and Item so
    ''' each pair occurs once. The version row is inserted right after, so a new table is never
    ''' empty.
    ''' </summary>
    Private Sub CreateINITable(ByVal sTableName As String)
        Dim sSQL As String

        If Not mbDatabase Then
            Throw New Exception("CreateINIDatable called in memory-only mode")
        End If

        sSQL = "CREATE TABLE [" & sTableName & "] ([Section] TEXT(255) NOT NULL, [Item] TEXT(255) NOT NULL, [Type] INT NOT NULL, [Description] TEXT(255), [DataBoolean] BIT, [DataDate] DATETIME, [DataLong] LONG, [DataString] MEMO, [DataSingle] SINGLE, [DataDouble] DOUBLE, [DataCurrency] CURRENCY, [DataBlob] LONGBINARY, Primary Key([Section], [Item]))"
        moDB.Execute(sSQL)
        ' Refresh makes the new table visible in TableDefs, which TableExists scans.
        moDB.TableDefs.Refresh()

        sSQL = "INSERT INTO [" & sTableName & "] ([Section], [Item], [Type], [Description], [DataString]) " & "Values('Default', 'Version', " & enuIniType.enuIniString & ", 'Version for this INI table.', '" & INI_VERSION & "')"
        moDB.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Re-reads the table, dropping the current cache and connection first. Does nothing in
    ''' memory-only mode, where msDatabasePath is empty.
    ''' </summary>
    Public Sub Reload()
        Const PROC_NAME As String = "CIni.Reload" : Dim sNative As String = ""

        Try
            If (msDatabasePath Is Nothing) OrElse (msDatabasePath.Length = 0) Then
                Exit Sub
            End If

            ' Dispose leaves msDatabasePath, msTable and mbExternalDatabase as they were, which
            ' the reopen below depends on.
            Dispose()

            If (Not mbExternalDatabase) Then
                Initialize(msDatabasePath, msTable)
            Else
                Initialize(msDatabasePath, msTable, vbNullString, moDB, goDBEngine)
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes msTable from the database and then releases the recordset, connection and cache, so
    ''' Initialize must run before the instance is used again. Throws in memory-only mode, where
    ''' there is no table.
    ''' </summary>
    Public Sub DropTable()
        Const PROC_NAME As String = "CIni.DropTable" : Dim sNative As String = ""

        Try
            Dim sSQL As String

            If Not mbDatabase Then
                Throw New Exception("DropTable called in memory-only mode")
            End If

            ' Closed before the DROP so this object's own recordset does not keep the table open.
            If mrsData IsNot Nothing Then
                mrsData.Close()
                mrsData = Nothing
            End If

            If TableExists(msTable) Then
                sSQL = "DROP TABLE [" & msTable & "]"
                moDB.Execute(sSQL)
            End If

            ' Both branches end in Cleanup; Dispose adds the logging wrapper, and an external
            ' connection stays open either way.
            If (Not mbExternalDatabase) Then
                Dispose()
            Else
                Cleanup()
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive, culture-invariant scan of the connection's TableDefs; needs an open moDB.
    ''' </summary>
    Public Function TableExists(ByVal sTableName As String) As Boolean
        Const PROC_NAME As String = "CIni.TableExists"

        Dim sNative As String = ""

        Try
            Dim nTable As Integer
            Dim bExists As Boolean

            For nTable = 0 To moDB.TableDefs.Count - 1
                If String.Compare(moDB.TableDefs(nTable).Name, sTableName, ignoreCase:=True, culture:=System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    bExists = True
                    Exit For
                End If
            Next nTable

            TableExists = bExists
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies three string settings of one section from the INI table of another database into this
    ''' instance, then reloads this instance's table. Missing values fall back to the fixed defaults
    ''' given to LoadData, and the third item is written only when non-empty, so an existing value
    ''' here is not replaced by an empty one.
    ''' </summary>
    Public Sub CopyCountryAndExchange(ByVal sDBPath As String, ByVal sSection As String, ByVal sItemCountry As String, ByVal sItemExchange As String, ByVal sItemCountrySymbolsDB As String)
        Const PROC_NAME As String = "CIni.CopyCountryAndExchange" : Dim sNative As String = ""

        Try
            Dim oIni As CIni
            Dim sCountry As String
            Dim sExchange As String
            Dim sCountrySymbolsDB As String

            ' The other database is opened with the fixed table name INI regardless of msTable,
            ' and this constructor creates it when missing.
            oIni = New CIni(sDBPath, "INI")
            sCountry = oIni.LoadData(sSection, sItemCountry, "US")
            sExchange = oIni.LoadData(sSection, sItemExchange, "NASDAQ")
            sCountrySymbolsDB = oIni.LoadData(sSection, sItemCountrySymbolsDB, "")
            oIni.Dispose()

            SaveData(sSection, sItemCountry, sCountry)
            SaveData(sSection, sItemExchange, sExchange)
            If sCountrySymbolsDB.Length > 0 Then
                SaveData(sSection, sItemCountrySymbolsDB, sCountrySymbolsDB)
            End If

            ' Rebuilds the connection, recordset and cache from this instance's own path and
            ' table; passing Nothing for oDB opens the path directly and clears
            ' mbExternalDatabase.
            Initialize(msDatabasePath, msTable, vbNullString, Nothing, goDBEngine)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

#Region "Load"
    ''' <summary>
    ''' Reads from the cache only. Each typed overload follows this pattern: count the lookup, find
    ''' the section and then the item, convert with the matching conversion function, or return the
    ''' default. A stored value that cannot convert, such as the text "abc" for a Boolean, raises an
    ''' error that goes to the catch filter instead of returning the default.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CBool(mcolData.Item(sSection).Item(sItem))
            End If

            Return bDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' A stored string is parsed by CType using the current culture's date format.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Date) As Date
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CType(mcolData.Item(sSection).Item(sItem), Date)
            End If

            Return dDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Any stored type converts to text, so a Boolean saved with SaveData reads back here as "True"
    ''' or "False".
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CStr(mcolData.Item(sSection).Item(sItem))
            End If

            Return sDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' A stored number above 255 or below 0 raises an overflow error instead of returning the
    ''' default.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Byte) As Byte
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CByte(mcolData.Item(sSection).Item(sItem))
            End If

            Return nDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Values outside −32768 to 32767 overflow; a stored 40000, for example, does not fit.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Short) As Short
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CShort(mcolData.Item(sSection).Item(sItem))
            End If

            Return nDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Also used by the Color overload, LineColor, LineStyle and the form and control helpers; a
    ''' cached Long above Int32.MaxValue overflows here.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer) As Integer
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CInt(mcolData.Item(sSection).Item(sItem))
            End If

            Return nDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal lDefault As Long) As Long
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CLng(mcolData.Item(sSection).Item(sItem))
            End If

            Return lDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Whole numbers convert too; a stored Double is narrowed to Single precision.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Single) As Single
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CSng(mcolData.Item(sSection).Item(sItem))
            End If

            Return fDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Double) As Double
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CDbl(mcolData.Item(sSection).Item(sItem))
            End If

            Return dDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads values saved under the CURRENCY code.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Decimal) As Decimal
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return CDec(mcolData.Item(sSection).Item(sItem))
            End If

            Return fDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function
    ''' <summary>
    ''' DirectCast requires the stored value to be a byte array already; any other stored type
    ''' throws InvalidCastException rather than returning the default.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal abDefault As Byte()) As Byte()
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            mnLoadCount += 1

            If mcolData.ContainsKey(sSection) AndAlso (mcolData.Item(sSection).ContainsKey(sItem)) Then
                Return DirectCast(mcolData.Item(sSection).Item(sItem), Byte())
            End If

            Return abDefault
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Colors are kept as their 32-bit ARGB integer through the Integer overload, so white, whose
    ''' ARGB is −1, is stored as −1 and rebuilt by Color.FromArgb.
    ''' </summary>
    Public Overloads Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As Color) As Color
        Const PROC_NAME As String = "CIni.LoadData" : Dim sNative As String = ""

        Try
            LoadData = Color.FromArgb(LoadData(sSection, sItem, oColor.ToArgb))
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads 16 entries named CustomColor_0 to CustomColor_15 in the given section, each defaulting
    ''' to white.
    ''' </summary>
    Public Function LoadCustomColors(ByVal sSection As String) As Color()
        Const PROC_NAME As String = "CIni.LoadCustomColors" : Dim sNative As String = ""

        Try
            Dim aoColor(15) As Color
            Dim nCustomColor As Integer

            For nCustomColor = 0 To aoColor.Length - 1
                aoColor(nCustomColor) = LoadData(sSection, "CustomColor_" & nCustomColor, Color.White)
            Next nCustomColor
            Return aoColor
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function
#End Region

#Region "Save"
    ''' <summary>
    ''' Writes one entry per array element with the same naming as LoadCustomColors, which reads
    ''' back only indexes 0 to 15.
    ''' </summary>
    Public Sub SaveCustomColors(ByVal sSection As String, ByVal aoColor() As Color)
        Const PROC_NAME As String = "CIni.SaveCustomColors" : Dim sNative As String = ""

        Try
            Dim nCustomColor As Integer

            For nCustomColor = 0 To aoColor.Length - 1
                SaveData(sSection, "CustomColor_" & nCustomColor, aoColor(nCustomColor))
            Next nCustomColor
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' The typed SaveData overloads only pick the Type code and pass the value to SaveTypedData,
    ''' which stores it in the cache and, when a table is attached, in the row for that section and
    ''' item.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniBoolean, bData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniDate, dData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is turned into an empty string because SaveTypedData silently ignores Nothing
    ''' values.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            If sData Is Nothing Then
                sData = ""
            End If
            SaveTypedData(sSection, sItem, enuIniType.enuIniString, sData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stored under the Long code; the cache keeps the Byte itself until the next reload reads the
    ''' value back from DataLong.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Byte)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' SaveTypedData converts with CInt before writing to DataLong, so a value outside the Integer
    ''' range raises an overflow error after the cache has already taken the new value.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal lData As Long)
        Const PROC_NAME As String = "CIni.SaveData"
        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniLong, lData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
        Const PROC_NAME As String = "CIni.SaveData"
        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniSingle, fData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Double)
        Const PROC_NAME As String = "CIni.SaveData"
        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniDouble, dData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Decimal)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniCurrency, fData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' The array reference itself goes into the cache, so later changes to the caller's array show
    ''' up in LoadData results until the next reload.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal abData() As Byte)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveTypedData(sSection, sItem, enuIniType.enuIniBlob, abData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub
    ''' <summary>
    ''' Stored as the color's ARGB integer; the Color overload of LoadData reverses it.
    ''' </summary>
    Public Overloads Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As Color)
        Const PROC_NAME As String = "CIni.SaveData"

        Dim sNative As String = ""

        Try
            SaveData(sSection, sItem, oColor.ToArgb)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub
#End Region

#Region "Form and Control"
    ''' <summary>
    ''' Uses the form's Name as the section.
    ''' </summary>
    Public Overloads Sub SaveFormPosition(ByVal oFrm As System.Windows.Forms.Form)
        Const PROC_NAME As String = "CIni.SaveFormPosition"

        Dim sNative As String = ""

        Try
            SaveFormPosition(oFrm, oFrm.Name)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' WindowState is saved first, then the form is switched to Normal while size and position are
    ''' saved so the stored bounds are its normal ones rather than the maximized or minimized ones,
    ''' and finally the original state is put back.
    ''' </summary>
    Public Overloads Sub SaveFormPosition(ByVal oFrm As System.Windows.Forms.Form, ByVal sSectionName As String)
        Const PROC_NAME As String = "CIni.SaveFormPosition"

        Dim sNative As String = ""

        Try
            Dim nOriginalWindowState As Windows.Forms.FormWindowState

            ' Stored as an Integer so RestoreFormPosition reads it through the Integer overload.
            SaveData(sSectionName, "WindowState", CInt(oFrm.WindowState))
            nOriginalWindowState = oFrm.WindowState
            If oFrm.WindowState <> System.Windows.Forms.FormWindowState.Normal Then oFrm.WindowState = System.Windows.Forms.FormWindowState.Normal
            SaveData(sSectionName, "Width", oFrm.Width)
            SaveData(sSectionName, "Height", oFrm.Height)
            SaveData(sSectionName, "Left", oFrm.Left)
            SaveData(sSectionName, "Top", oFrm.Top)
            If oFrm.WindowState <> nOriginalWindowState Then oFrm.WindowState = nOriginalWindowState
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the form's Name as the section.
    ''' </summary>
    Public Overloads Sub RestoreFormPosition(ByVal oFrm As System.Windows.Forms.Form, ByVal oLocationDefault As System.Drawing.Point, ByVal oSizeDefault As System.Drawing.Size)
        Const PROC_NAME As String = "CIni.RestoreFormPosition"

        Dim sNative As String = ""

        Try
            RestoreFormPosition(oFrm, oFrm.Name, oLocationDefault, oSizeDefault)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Restores location, size and window state saved by SaveFormPosition. The stored point is
    ''' checked against the screen Screen.GetBounds returns for it, and a coordinate outside that
    ''' screen's range moves to its left or top edge: on a 1920-wide screen at X 0, a stored Left of
    ''' 2500 becomes 0, while Top is checked separately.
    ''' </summary>
    Public Overloads Sub RestoreFormPosition(ByVal oFrm As System.Windows.Forms.Form, ByVal sSectionName As String, ByVal oLocationDefault As System.Drawing.Point, ByVal oSizeDefault As System.Drawing.Size)
        Const PROC_NAME As String = "CIni.RestoreFormPosition"

        Dim sNative As String = ""

        Try
            Dim rectSize As System.Drawing.Rectangle
            Dim rectReg As System.Drawing.Rectangle

            rectSize = New System.Drawing.Rectangle
            rectReg = New System.Drawing.Rectangle

            rectReg.X = LoadData(sSectionName, "Left", oLocationDefault.X)
            rectReg.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)
            rectSize.Width = LoadData(sSectionName, "Width", oSizeDefault.Width)
            rectSize.Height = LoadData(sSectionName, "Height", oSizeDefault.Height)

            Dim eWindowState As Windows.Forms.FormWindowState

            ' The form's current state is the default, so with nothing stored the state stays as
            ' it is.
            eWindowState = CType(LoadData(sSectionName, "WindowState", CInt(oFrm.WindowState)), Windows.Forms.FormWindowState)

            Dim screenSize As System.Drawing.Rectangle
            screenSize = System.Windows.Forms.Screen.GetBounds(rectReg.Location)
            If (rectReg.X < screenSize.X Or rectReg.X > screenSize.Right) Then
                rectReg.X = screenSize.X
            End If

            If (rectReg.Y < screenSize.Top Or rectReg.Y > screenSize.Bottom) Then
                rectReg.Y = screenSize.Y
            End If

            oFrm.Location = rectReg.Location
            ' Fixed-size borders keep their designed size; only sizable borders take the stored
            ' size.
            If oFrm.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Or oFrm.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                oFrm.Size = rectSize.Size
            End If

            ' A saved Minimized state is ignored, so the form opens in its current state instead.
            If eWindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                oFrm.WindowState = eWindowState
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the four-argument overload but restores only location and window state, never the
    ''' size.
    ''' </summary>
    Public Overloads Sub RestoreFormPosition(ByVal oFrm As System.Windows.Forms.Form, ByVal sSectionName As String, ByVal oLocationDefault As System.Drawing.Point)
        Const PROC_NAME As String = "CIni.RestoreFormPosition"

        Dim sNative As String = ""

        Try
            Dim rectReg As System.Drawing.Rectangle

            rectReg = New System.Drawing.Rectangle

            rectReg.X = LoadData(sSectionName, "Left", oLocationDefault.X)
            rectReg.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)

            Dim eWindowState As Windows.Forms.FormWindowState

            eWindowState = CType(LoadData(sSectionName, "WindowState", CInt(oFrm.WindowState)), Windows.Forms.FormWindowState)

            Dim screenSize As System.Drawing.Rectangle
            screenSize = System.Windows.Forms.Screen.GetBounds(rectReg.Location)
            If (rectReg.X < screenSize.X Or rectReg.X > screenSize.Right) Then
                rectReg.X = screenSize.X
            End If

            If (rectReg.Y < screenSize.Top Or rectReg.Y > screenSize.Bottom) Then
                rectReg.Y = screenSize.Y
            End If

            oFrm.Location = rectReg.Location

            If eWindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                oFrm.WindowState = eWindowState
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Seeds the dialog's custom colors with presets when its array has at least 16 slots, lets any
    ''' value saved under the ColorDialog section replace each slot, and assigns the array back so
    ''' the dialog takes the result.
    ''' </summary>
    Public Sub LoadColorDialogCustomColors(ByVal oDialog As System.Windows.Forms.ColorDialog)
        Const PROC_NAME As String = "CIni.LoadColorDialogCustomColors"

        Dim sNative As String = ""

        Try
            Dim nColors() As Integer
            Dim nColor As Integer

            nColors = oDialog.CustomColors
            If nColors.Length >= 16 Then
                ' The first two presets follow the current system Control and Info colors in Win32
                ' form; the rest are fixed Win32 color integers.
                nColors(0) = ColorTranslator.ToWin32(System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control))
                nColors(1) = ColorTranslator.ToWin32(System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Info))
                nColors(2) = 12700079
                nColors(3) = 10660214
                nColors(4) = 11265989
                nColors(5) = 6082445
                nColors(6) = 56576
                nColors(7) = 48896
                nColors(8) = 9089279
                nColors(9) = 4227327
                nColors(10) = 8684737
                nColors(11) = 410244
                nColors(12) = 13213941
                nColors(13) = 10376943
                nColors(14) = 16765595
                nColors(15) = 16288512
            End If
            For nColor = 0 To nColors.Length - 1
                ' Values are stored in the dialog's own Win32 integer form, under item names
                ' CustomColor_0 onward.
                nColors(nColor) = LoadData("ColorDialog", "CustomColor_" & nColor, nColors(nColor))
            Next nColor
            oDialog.CustomColors = nColors
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves each slot of the dialog's array so LoadColorDialogCustomColors can restore each one.
    ''' </summary>
    Public Sub SaveColorDialogCustomColors(ByVal oDialog As System.Windows.Forms.ColorDialog)
        Const PROC_NAME As String = "CIni.SaveColorDialogCustomColors"

        Dim sNative As String = ""

        Try
            Dim nColors() As Integer
            Dim nColor As Integer

            nColors = oDialog.CustomColors
            For nColor = 0 To nColors.Length - 1
                SaveData("ColorDialog", "CustomColor_" & nColor, nColors(nColor))
            Next nColor
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' The control's Name is the section, so controls sharing a name, even on different forms,
    ''' share the stored size.
    ''' </summary>
    Public Sub SaveControlSize(ByVal oControl As System.Windows.Forms.Control)
        Const PROC_NAME As String = "CIni.SaveControlSize"

        Dim sNative As String = ""

        Try
            SaveData(oControl.Name, "Width", oControl.Width)
            SaveData(oControl.Name, "Height", oControl.Height)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults apply per dimension, so a stored width with no stored height still restores the
    ''' width.
    ''' </summary>
    Public Sub RestoreControlSize(ByVal oControl As System.Windows.Forms.Control, ByVal oSizeDefault As System.Drawing.Size)
        Const PROC_NAME As String = "CIni.RestoreControlSize"

        Dim sNative As String = ""

        Try
            oControl.Width = LoadData(oControl.Name, "Width", oSizeDefault.Width)
            oControl.Height = LoadData(oControl.Name, "Height", oSizeDefault.Height)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub
#End Region

#Region "Published"
    ''' <summary>
    ''' Returns the cached object as stored, with no conversion, so its runtime type reflects how it
    ''' was saved or which column it was loaded from; the default comes back when section or item is
    ''' missing.
    ''' </summary>
    Public Function LoadTypedData(ByVal sSection As String, ByVal sItem As String, ByVal vDefault As Object) As Object
        Const PROC_NAME As String = "CIni.LoadTypedData" : Dim sNative As String = ""

        Try
            Dim oData As Object
            Dim oList As SortedList

            If mcolData.ContainsKey(sSection) Then
                oList = mcolData.Item(sSection)
                If oList.Contains(sItem) Then
                    oData = oList.Item(sItem)
                Else
                    oData = vDefault
                End If
            Else
                oData = vDefault
            End If

            mnLoadCount += 1

            Return oData
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Hands out the cache's own section list, not a copy: changes made through oList alter what
    ''' LoadData returns but never reach the table. oList is left untouched when the section is
    ''' absent.
    ''' </summary>
    Public Function GetItemListInSection(ByVal sSection As String, ByRef oList As SortedList) As Boolean
        Const PROC_NAME As String = "CIni.GetItemListInSection" : Dim sNative As String = ""

        Try
            Dim bResult As Boolean
            Dim oData As SortedList

            bResult = False
            If mcolData.ContainsKey(sSection) Then
                oData = mcolData.Item(sSection)
                oList = oData
                bResult = True
            End If

            Return bResult
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Collects into the caller's list each cached section whose name, with leading spaces trimmed,
    ''' starts with sSearch ignoring case; oList must already exist. A section not yet in oList is
    ''' added as the cache's own list, and one already present gets only the items it lacks, so
    ''' values already in oList win.
    ''' </summary>
    Public Function GetItemListSectionStartWith(ByVal sSearch As String, ByRef oList As SortedList) As Boolean
        Const PROC_NAME As String = "CIni.GetItemListSectionStartWith" : Dim sNative As String = ""
        Dim bResult As Boolean

        Try
            Dim oSectionNames As System.Collections.Generic.IList(Of String)
            Dim nIndex As Integer
            Dim oKey As String
            Dim oOrginalData As SortedList
            Dim oUpdateData As SortedList
            Dim nItem As Integer
            Dim sKey As String
            Dim vData As Object

            ' Keys of the generic sorted list come in sorted order, so sections are visited
            ' alphabetically ignoring case.
            oSectionNames = mcolData.Keys
            For nIndex = 0 To oSectionNames.Count - 1
                oKey = oSectionNames.Item(nIndex)

                ' Only the section name is trimmed; leading spaces in sSearch are kept and must
                ' match.
                bResult = oKey.TrimStart.ToUpper.StartsWith(sSearch.ToUpper)
                If bResult Then
                    oOrginalData = mcolData.Item(oKey)

                    If Not oList.Contains(oKey) Then
                        oList.Add(oKey, oOrginalData)
                    Else
                        ' If this entry came from an earlier call it is the cache's own list, so
                        ' the items added below change the cache too.
                        oUpdateData = DirectCast(oList.Item(oKey), SortedList)
                        For nItem = 0 To oOrginalData.Count - 1
                            sKey = CStr(oOrginalData.GetKey(nItem))
                            If Not oUpdateData.Contains(sKey) Then
                                vData = oOrginalData.GetByIndex(nItem)
                                oUpdateData.Add(sKey, vData)
                            End If
                        Next nItem
                    End If
                End If
            Next nIndex

            Return bResult
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' True only when the section and item are cached with a non-DBNull value; rows skipped by
    ''' BuildDataList count as absent.
    ''' </summary>
    Public Function IsExistData(ByVal sSection As String, ByVal sItem As String) As Boolean
        Const PROC_NAME As String = "CIni.IsExistData" : Dim sNative As String = ""

        Try
            Dim bIsExist As Boolean
            Dim oList As SortedList

            bIsExist = False
            If mcolData.ContainsKey(sSection) Then
                oList = mcolData.Item(sSection)
                If oList.Contains(sItem) Then
                    If Not IsDBNull(oList.Item(sItem)) Then bIsExist = True
                End If
            End If

            Return bIsExist
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' A section can exist with no items, for example when all of its table rows held null values.
    ''' </summary>
    Public Function IsExistSection(ByVal sSection As String) As Boolean
        Const PROC_NAME As String = "CIni.IsExistSection" : Dim sNative As String = ""

        Try
            Dim bIsExist As Boolean

            bIsExist = False
            If mcolData.ContainsKey(sSection) Then
                bIsExist = True
            End If

            Return bIsExist
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Single write path for all saves. The cache is updated first, replacing any previous value
    ''' and its type; then, with a table attached, the matching row is found in mrsData, edited or
    ''' added, and given the Type code and the value in the one column that code names. Columns
    ''' filled under an earlier type keep their contents, and loading reads only the column named by
    ''' Type.
    ''' </summary>
    Private Sub SaveTypedData(ByVal sSection As String, ByVal sItem As String, ByVal nType As enuIniType, ByVal vData As Object)
        Dim oList As SortedList
        Dim bNewItem As Boolean

        ' Cannot save a nothing value
        If vData Is Nothing Then Exit Sub

        ' After Dispose or Cleanup the cache is gone, and saves are dropped without error until
        ' Initialize runs.
        If mcolData Is Nothing Then Exit Sub

        If mcolData.ContainsKey(sSection) Then
            oList = mcolData.Item(sSection)
            If oList.Contains(sItem) Then
                ' Removing and re-adding lets the new value change type, for example from Integer
                ' to String.
                oList.Remove(sItem)
            Else
                bNewItem = True
            End If
        Else
            oList = New SortedList(New CaseInsensitiveComparer)
            mcolData.Add(sSection, oList)
            bNewItem = True
        End If

        oList.Add(sItem, vData)

        If mbDatabase Then
            ' An item new to the cache may still have a row, for instance one whose value was null
            ' or whose Type was 0 and so was skipped by BuildDataList; that row is edited instead
            ' of adding a second row with the same key.
            If bNewItem Then
                mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
                If Not mrsData.NoMatch Then
                    mrsData.Edit()
                Else
                    mrsData.AddNew()
                    mrsData.Fields.Item("Description").Value = ""
                End If
            Else
                ' The item was cached, so its row is expected in the recordset and is edited in
                ' place.
                mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
                mrsData.Edit()
            End If

            ' Key columns are set on both edited and new rows; a new row needs them because the
            ' schema declares them NOT NULL.
            mrsData.Fields.Item("Section").Value = sSection
            mrsData.Fields.Item("Item").Value = sItem
            mrsData.Fields.Item("Type").Value = nType
            Select Case nType
                Case enuIniType.enuIniBoolean
                    mrsData.Fields.Item("DataBoolean").Value = CBool(vData)
                Case enuIniType.enuIniDate
                    mrsData.Fields.Item("DataDate").Value = CDate(vData)
                Case enuIniType.enuIniLong
                    ' Values outside the Integer range overflow here, after the cache has already
                    ' changed.
                    mrsData.Fields.Item("DataLong").Value = CInt(vData)
                Case enuIniType.enuIniString
                    mrsData.Fields.Item("DataString").Value = CStr(vData)
                Case enuIniType.enuIniSingle
                    mrsData.Fields.Item("DataSingle").Value = CSng(vData)
                Case enuIniType.enuIniDouble
                    mrsData.Fields.Item("DataDouble").Value = CDbl(vData)
                Case enuIniType.enuIniCurrency
                    mrsData.Fields.Item("DataCurrency").Value = CDec(vData)
                Case enuIniType.enuIniBlob
                    ' Byte arrays go into the LONGBINARY column unconverted.
                    mrsData.Fields.Item("DataBlob").Value = vData
                Case Else
                    ' Code 0 values are written as text, but BuildDataList ignores code 0 rows, so
                    ' they do not come back after a reload.
                    mrsData.Fields.Item("DataString").Value = CStr(vData)
            End Select
            ' mnSaveCount counts only writes that reached the table.
            mrsData.Update()
            mnSaveCount += 1
        End If
    End Sub

    ''' <summary>
    ''' Empty in memory-only mode; for an adopted connection it holds that connection's Name.
    ''' </summary>
    Public ReadOnly Property DatabasePath() As String
        Get
            Const PROC_NAME As String = "CIni.DatabasePath" : Dim sNative As String = ""

            Try
                Return msDatabasePath
            Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
                EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Table() As String
        Get
            Const PROC_NAME As String = "CIni.Table" : Dim sNative As String = ""

            Try
                Return msTable
            Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
                EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setting it changes the engine DatabaseOpen and ConnectDB use later; Init replaces it with
    ''' its argument or goDBEngine() on each Initialize.
    ''' </summary>
    Public Property DBEngine() As DAO.DBEngine
        Get
            Const PROC_NAME As String = "CIni.DBEngine" : Dim sNative As String = ""

            Try
                Return moDBEngine
            Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
                EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
            End Try
        End Get
        <CLSCompliant(False)> Set(ByVal Value As DAO.DBEngine)
            moDBEngine = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes from the table first, then requeries mrsData so its rows match the table before the
    ''' next save searches them, then drops the section from the cache.
    ''' </summary>
    Public Sub DeleteSection(ByVal sSection As String) Implements EldeLin.INSINI.DeleteSection
        Const PROC_NAME As String = "CIni.DeleteSection" : Dim sNative As String = ""

        Try
            Dim sSQL As String

            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            If mcolData.ContainsKey(sSection) Then mcolData.Remove(sSection)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes items whose names start with param_ from one section, in the table with the Jet LIKE
    ''' pattern 'param_*' and in the cache by a trimmed, lowercased prefix test.
    ''' </summary>
    Public Sub DeleteParamInOneSection(ByVal sSection As String)
        Const PROC_NAME As String = "CIni.DeleteParamInOneSection" : Dim sNative As String = ""

        Try
            Dim sSQL As String
            Dim oList As SortedList
            Dim nIndex As Integer
            Dim aItemToRemove As ArrayList

            aItemToRemove = New ArrayList

            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item LIKE 'param_*'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            If mcolData.ContainsKey(sSection) Then
                oList = mcolData.Item(sSection)
                For nIndex = 0 To oList.Count - 1
                    If CStr(oList.GetKey(nIndex)).Trim.ToLower.StartsWith("param_") Then
                        ' Indexes are collected first because removing during the scan would shift
                        ' the entries still to be checked.
                        aItemToRemove.Add(nIndex)
                    End If
                Next nIndex
                'remove in the array list from last to first item
                For nIndex = aItemToRemove.Count - 1 To 0 Step -1
                    ' With matches at indexes 1 and 3, index 3 goes first; removing 1 first would
                    ' move the second match to index 2.
                    oList.RemoveAt(CInt(aItemToRemove.Item(nIndex)))
                Next nIndex
                'save the changes
                mcolData.Item(sSection) = oList
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub


    ''' <summary>
    ''' Get a count of parameters found for a given section
    ''' </summary>
    ''' <param name="sSection"></param>
    ''' <returns>-1 means the section was not found</returns>
    Public Function GetNumberOfParametersFromDB(ByVal sSection As String) As Integer
        Const PROC_NAME As String = "CIni.GetNumberOfParametersFromDB" : Dim sNative As String = ""

        Try
            Dim oList As SortedList
            Dim nIndex As Integer
            Dim nCount As Integer = 0


            ' Counts from the cache, not the table: items whose names, trimmed and lowercased,
            ' start with param_. A cached section with no such items gives 0.
            If mcolData.ContainsKey(sSection) Then
                oList = mcolData.Item(sSection)
                For nIndex = 0 To oList.Count - 1
                    If CStr(oList.GetKey(nIndex)).Trim.ToLower.StartsWith("param_") Then
                        nCount += 1
                    End If
                Next nIndex
            Else
                nCount = -1
            End If

            Return nCount
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function


    ''' <summary>
    ''' Same order as DeleteSection: table delete, requery, then cache. Deleting a missing item
    ''' raises no error.
    ''' </summary>
    Public Sub DeleteItem(ByVal sSection As String, ByVal sItem As String) Implements EldeLin.INSINI.DeleteItem
        Const PROC_NAME As String = "CIni.DeleteItem" : Dim sNative As String = ""

        Try
            Dim sSQL As String
            Dim oList As SortedList

            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'"
                moDB.Execute(sSQL)
                mrsData.Requery()
            End If

            If mcolData.ContainsKey(sSection) Then
                oList = mcolData.Item(sSection)
                If oList.Contains(sItem) Then
                    oList.Remove(sItem)
                End If
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the destination section with a copy of the source within this table and cache. In
    ''' the table the destination rows are deleted and the source rows inserted under the new name
    ''' by one INSERT … SELECT; in the cache a new list is filled from the source's entries.
    ''' </summary>
    Public Overloads Sub CopySection(ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const PROC_NAME As String = "CIni.CopySection" : Dim sNative As String = ""

        Try
            Dim sSQL As String
            Dim oSectionSource As SortedList
            Dim oSectionDestination As SortedList
            Dim nIndex As Integer
            Dim sItem As String

            If mbDatabase Then
                sSQL = "DELETE * FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSectionDestination) & "'"
                moDB.Execute(sSQL)
            End If

            If mcolData.ContainsKey(sSectionDestination) Then
                mcolData.Remove(sSectionDestination)
            End If


            If mbDatabase Then
                sSQL = "INSERT INTO [" & msTable & "] (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob FROM [" & msTable & "] WHERE Section='" & modDBUtils.SQLFixup(sSectionSource) & "'"
                moDB.Execute(sSQL)
                ' Requery so mrsData holds the inserted rows before any later save searches it.
                mrsData.Requery()
            End If

            ' A source missing from the cache leaves the destination removed from the cache.
            If Not mcolData.ContainsKey(sSectionSource) Then Exit Sub
            oSectionSource = mcolData.Item(sSectionSource)
            oSectionDestination = New SortedList(New CaseInsensitiveComparer)
            For nIndex = 0 To oSectionSource.Count - 1
                sItem = CStr(oSectionSource.GetKey(nIndex))
                ' Values are added as they are, so byte arrays are shared between the two
                ' sections.
                oSectionDestination.Add(sItem, oSectionSource.Item(sItem))
            Next nIndex
            mcolData.Add(sSectionDestination, oSectionDestination)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub
    ''' <summary>
    ''' Copies a section from the INI table of another database into this table, then rebuilds this
    ''' instance from its own path. Rows are deleted here with LIKE, so wildcards in
    ''' sSectionDestination remove each matching section; the insert is run by the other instance
    ''' through CopyDBSectionTo, which targets this database with an IN clause.
    ''' </summary>
    Public Overloads Sub CopySection(ByVal sSourcePath As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const PROC_NAME As String = "CIni.CopySection" : Dim sNative As String = ""

        Try
            Dim oIni As CIni
            Dim sSQL As String

            ' The source database is opened with the fixed table name INI and is created when
            ' missing.
            oIni = New CIni(sSourcePath, "INI")

            If Not mbDatabase Then
                Throw New NotSupportedException("CopySection is not supported for non-database Ini objects")
            End If

            sSQL = "DELETE * FROM [" & msTable & "] WHERE Section LIKE '" & modDBUtils.SQLFixup(sSectionDestination) & "'"
            moDB.Execute(sSQL)
            oIni.CopyDBSectionTo(msDatabasePath, msTable, sSectionSource, sSectionDestination)

            oIni.Dispose()
            oIni = Nothing
            ' The rows were added through another connection, so this instance drops its recordset
            ' and cache and reopens from msDatabasePath to see them.
            Dispose()
            Initialize(msDatabasePath, msTable, vbNullString, Nothing, goDBEngine)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copy the contents of one INI Section to another section in a different database
    ''' </summary>
    ''' <param name="sDestinationPath">Full path to destination database file</param>
    ''' <param name="sDestinationTable">Which database table in the destination to use</param>
    ''' <param name="sSectionSource">Source INI section to copy from in this database/table</param>
    ''' <param name="sSectionDestination">If wildcard (*) not used in the sSectionSource param, this parameter specifies the destination INI section</param>
    ''' <remarks>If a wildcard is used to select source section names, this routine simply copy the section naing to the destination. Otherwise sSectionDestination is used to specify the destination section name instead of the sSectionSource name.</remarks>
    Public Sub CopyDBSectionTo(ByVal sDestinationPath As String, ByVal sDestinationTable As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Const PROC_NAME As String = "CIni.CopyDBSectionTo" : Dim sNative As String = ""

        Try
            Dim sSQL As String

            If Not mbDatabase Then
                Throw New NotSupportedException("CopySection is not supported for non-database Ini objects")
            End If

            If sSectionSource.Contains("*") Then
                ' If Section Source holds wildcards, choose the section names from the source
                sSQL = "INSERT INTO [" & sDestinationTable & "] (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                        "IN '" & modDBUtils.SQLFixup(sDestinationPath) & "' " & _
                        "SELECT Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob " & _
                        "FROM [" & msTable & "] " & _
                        "WHERE [Section] LIKE '" & modDBUtils.SQLFixup(sSectionSource) & "'"
            Else
                ' Otherwise, the source is a direction mapping to the destination
                sSQL = "INSERT INTO [" & sDestinationTable & "] (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                        "IN '" & modDBUtils.SQLFixup(sDestinationPath) & "' " & _
                        "SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob " & _
                        "FROM [" & msTable & "] " & _
                        "WHERE [Section] = '" & modDBUtils.SQLFixup(sSectionSource) & "'"
            End If
            ' Runs on this instance's connection, reading msTable here and writing into the
            ' destination database named in the IN clause.
            moDB.Execute(sSQL)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a memory-only copy: the new instance has no connection, so saving to it never
    ''' touches a table. Each section gets a new item list, but the values are added as they are, so
    ''' byte arrays are shared with the original.
    ''' </summary>
    Public Function Clone() As CIni
        Const PROC_NAME As String = "CIni.Clone" : Dim sNative As String = ""

        Try
            Dim oCopy As CIni
            Dim oSectionSource As SortedList
            Dim oSectionDestination As SortedList
            Dim nSection As Integer
            Dim nItem As Integer

            oCopy = New CIni
            oCopy.mcolData.Clear()
            For nSection = 0 To Me.mcolData.Count - 1
                oSectionSource = Me.mcolData.Item(Me.mcolData.Keys(nSection))
                oSectionDestination = New SortedList(New CaseInsensitiveComparer)
                For nItem = 0 To oSectionSource.Count - 1
                    oSectionDestination.Add(oSectionSource.GetKey(nItem), oSectionSource.GetByIndex(nItem))
                Next nItem
                oCopy.mcolData.Add(Me.mcolData.Keys(nSection), oSectionDestination)
            Next nSection

            Return oCopy
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Missing sections are compared as empty lists, so two missing sections are equal and a
    ''' missing one sorts before any section with items.
    ''' </summary>
    Public Function CompareSections(ByVal sSection1 As String, ByVal sSection2 As String) As Integer
        Const PROC_NAME As String = "CIni.CompareSections"

        Dim sNative As String = ""

        Try
            Dim oSection1 As SortedList
            Dim oSection2 As SortedList

            ' Retrieve the sorted tree for the source section
            If Me.mcolData.ContainsKey(sSection1) Then
                oSection1 = Me.mcolData.Item(sSection1)
            Else
                oSection1 = New SortedList(New CaseInsensitiveComparer)
            End If

            ' Retrieve the sorted tree for the target section
            If Me.mcolData.ContainsKey(sSection2) Then
                oSection2 = Me.mcolData.Item(sSection2)
            Else
                oSection2 = New SortedList(New CaseInsensitiveComparer)
            End If

            Return CompareSections(oSection1, oSection2)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Orders two sections by item count first, then walks both in sorted order comparing key
    ''' names, then runtime type names, then values; the first difference decides. Because count
    ''' comes first, a section with 2 items sorts before one with 3 whatever their names.
    ''' </summary>
    Private Function CompareSections(ByVal oSection1 As SortedList, ByVal oSection2 As SortedList) As Integer
        Dim nItem As Integer
        Dim vValue1 As Object
        Dim vValue2 As Object
        Dim nResult As Integer
        Dim abValue1 As Byte()
        Dim abValue2 As Byte()
        Dim nLength As Integer
        Dim nIndex As Integer
        Dim lTemp As Integer
        Dim dValue1 As Double
        Dim dValue2 As Double

        nResult = oSection1.Count.CompareTo(oSection2.Count)
        If nResult <> 0 Then
            Return nResult
        End If

        For nItem = 0 To oSection1.Count - 1
            ' String.CompareTo is culture-sensitive and case-sensitive, so keys Abc and abc
            ' compare as different here.
            nResult = (CStr(oSection1.GetKey(nItem))).CompareTo(CStr(oSection2.GetKey(nItem)))
            If nResult <> 0 Then
                Return nResult
            End If
            vValue1 = oSection1.GetByIndex(nItem)
            vValue2 = oSection2.GetByIndex(nItem)

            ' Different types are ordered by full type name, for example System.Int32 before
            ' System.String, before any value is looked at.
            nResult = vValue1.GetType.ToString.CompareTo(vValue2.GetType.ToString)
            If nResult <> 0 Then
                Return nResult
            End If

            If vValue1.GetType Is GetType(Date) Then
                nResult = (CDate(vValue1)).CompareTo(CDate(vValue2))
            ElseIf vValue1.GetType Is GetType(Boolean) Then
                nResult = (CBool(vValue1)).CompareTo(CBool(vValue2))
            ElseIf vValue1.GetType Is GetType(Byte) Then
                nResult = (CByte(vValue1)).CompareTo(CByte(vValue2))
            ElseIf vValue1.GetType Is GetType(Integer) Then
                lTemp = CInt(vValue1)
                nResult = lTemp.CompareTo(CInt(vValue2))
            ElseIf vValue1.GetType Is GetType(Decimal) Then
                nResult = (CDec(vValue1)).CompareTo(CDec(vValue2))
            ElseIf vValue1.GetType Is GetType(Long) Then
                nResult = (CLng(vValue1)).CompareTo(CLng(vValue2))
            ElseIf vValue1.GetType Is GetType(String) Then
                nResult = (CStr(vValue1)).CompareTo(CStr(vValue2))
            ElseIf vValue1.GetType Is GetType(Single) Then
                nResult = (CSng(vValue1)).CompareTo(CSng(vValue2))
            ElseIf vValue1.GetType Is GetType(Double) Then
                dValue1 = CDbl(vValue1)
                dValue2 = CDbl(vValue2)
                nResult = dValue1.CompareTo(dValue2)
                ' Doubles within a relative difference of one millionth of the first value count
                ' as equal: 1.0 and 1.0000005 differ by 5E-7 relative and compare as 0. When
                ' either value is zero the exact result stands, so 0 and 1E-12 still differ.
                If nResult <> 0 AndAlso dValue1 <> 0 AndAlso dValue2 <> 0 AndAlso Math.Abs((dValue1 - dValue2) / dValue1) < 0.000001 Then
                    nResult = 0
                End If
            ElseIf vValue1.GetType Is GetType(Byte()) Then
                ' Compare binary values
                abValue1 = CType(vValue1, Byte())
                abValue2 = CType(vValue2, Byte())
                ' Nothing sorts before any array, and two Nothing values are equal.
                If (abValue1 Is Nothing) Or (abValue2 Is Nothing) Then
                    If (abValue1 Is Nothing) And (abValue2 Is Nothing) Then
                        nResult = 0
                    ElseIf abValue1 Is Nothing Then
                        nResult = -1
                    Else
                        nResult = +1
                    End If
                Else
                    nLength = (abValue1.Length)
                    ' Shorter arrays sort first; arrays of equal length are compared byte by byte
                    ' until the first difference.
                    nResult = nLength.CompareTo(abValue2.Length)
                    If nResult = 0 Then
                        nLength = abValue1.Length
                        For nIndex = 0 To nLength - 1
                            nResult = (abValue1(nIndex)).CompareTo(abValue2(nIndex))
                            If nResult <> 0 Then
                                Exit For
                            End If
                        Next nIndex
                    End If
                End If
            Else
                ' Unknown type
                Return 1
            End If
            If nResult <> 0 Then
                Return nResult
            End If
        Next nItem
        Return 0
    End Function

#Region "IComparable"
    ''' <summary>
    ''' Same scheme one level up: section count, then each section name in order, then the sections'
    ''' contents through CompareSections.
    ''' </summary>
    Private Function CompareData(ByVal oData1 As SortedList(Of String, SortedList), ByVal oData2 As SortedList(Of String, SortedList)) As Integer
        Dim nResult As Integer
        Dim nSection As Integer
        Dim sSection1 As String
        Dim sSection2 As String
        Dim oSection1 As SortedList
        Dim oSection2 As SortedList

        nResult = oData1.Count.CompareTo(oData2.Count)

        If nResult <> 0 Then
            Return nResult
        End If

        For nSection = 0 To oData1.Count - 1
            sSection1 = (oData1.Keys(nSection))
            sSection2 = (oData2.Keys(nSection))
            nResult = (sSection1).CompareTo(sSection2)
            If nResult <> 0 Then
                Return nResult
            End If

            oSection1 = oData1.Item(oData1.Keys(nSection))
            oSection2 = oData2.Item(oData2.Keys(nSection))
            nResult = CompareSections(oSection1, oSection2)
            If nResult <> 0 Then
                Return nResult
            End If
        Next nSection
        Return 0
    End Function
    ''' <summary>
    ''' Compares only the caches: same sections, items, value types and values give 0, regardless of
    ''' connection or table. Nothing compares as smaller than this instance; a non-CIni argument
    ''' raises ArgumentException, which goes through the catch filter like other errors.
    ''' </summary>
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
        Const PROC_NAME As String = "CIni.CompareTo" : Dim sNative As String = ""

        Try
            Dim oIni As CIni

            If oObj Is Nothing Then Return 1
            If Not (TypeOf oObj Is CIni) Then
                Throw New System.ArgumentException("Invalid object type (!=CIni).", oObj.ToString)
            End If
            oIni = CType(oObj, CIni)

            Return CompareData(mcolData, oIni.mcolData)
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function
#End Region

#Region "INSDisplaySettings"
    ''' <summary>
    ''' Colors for display settings are read through the Integer LoadData overload.
    ''' </summary>
    Private Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements EldeLin.INSDisplaySettings.LineColor
        Dim lResult As Integer

        lResult = LoadData(sSection, sItem, lDefaultColor)
        Return lResult
    End Function

    Private Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As EldeLin.enuLineStyle) As EldeLin.enuLineStyle Implements EldeLin.INSDisplaySettings.LineStyle
        Dim eResult As EldeLin.enuLineStyle

        ' Line styles are stored as their integer value; a stored number that is no defined style
        ' still converts without error.
        eResult = CType((LoadData(sSection, sItem, CInt(nDefaultLineStyle))), EldeLin.enuLineStyle)
        Return eResult
    End Function

    ''' <summary>
    ''' Uses the Short overload, so a stored width beyond the Short range overflows instead of
    ''' giving the default.
    ''' </summary>
    Private Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements EldeLin.INSDisplaySettings.LineWidth
        Dim nResult As Short

        nResult = LoadData(sSection, sItem, nDefaultLineWidth)
        Return nResult
    End Function
#End Region

#Region "INSIni"
    ''' <summary>
    ''' The INSINI members below forward to the matching public overloads, so they share the cache
    ''' and write-through behaviour of LoadData and SaveData.
    ''' </summary>
    Private Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean Implements EldeLin.INSINI.LoadBoolean
        Return LoadData(sSection, sItem, bDefaultData)
    End Function

    Private Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date Implements EldeLin.INSINI.LoadDate
        Return LoadData(sSection, sItem, dDefaultData)
    End Function

    Private Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer Implements EldeLin.INSINI.LoadLong
        Return LoadData(sSection, sItem, nDefaultData)
    End Function

    Private Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single Implements EldeLin.INSINI.LoadSingle
        Return LoadData(sSection, sItem, fDefaultData)
    End Function

    Private Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String Implements EldeLin.INSINI.LoadString
        Return LoadData(sSection, sItem, sDefaultData)
    End Function

    ''' <summary>
    ''' The default must be a byte array or Nothing; any other object makes DirectCast throw before
    ''' the lookup.
    ''' </summary>
    Private Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oDefaultBlob As Object) As Object Implements EldeLin.INSINI.LoadBlob
        Return LoadData(sSection, sItem, DirectCast(oDefaultBlob, Byte()))
    End Function

    Private Overloads Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean) Implements EldeLin.INSINI.SaveBoolean
        SaveData(sSection, sItem, bData)
    End Sub

    Private Overloads Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date) Implements EldeLin.INSINI.SaveDate
        SaveData(sSection, sItem, dData)
    End Sub

    Private Overloads Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer) Implements EldeLin.INSINI.SaveLong
        SaveData(sSection, sItem, nData)
    End Sub

    Private Overloads Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single) Implements EldeLin.INSINI.SaveSingle
        SaveData(sSection, sItem, fData)
    End Sub

    Private Overloads Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String) Implements EldeLin.INSINI.SaveString
        SaveData(sSection, sItem, sData)
    End Sub

    ''' <summary>
    ''' The value must be a byte array or Nothing; a Nothing array is then ignored by SaveTypedData.
    ''' </summary>
    Private Overloads Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) Implements EldeLin.INSINI.SaveBlob
        SaveData(sSection, sItem, DirectCast(oBlob, Byte()))
    End Sub

    ''' <summary>
    ''' A Nothing connection releases everything through Dispose; otherwise the connection is
    ''' adopted as external with the fixed table name Ini, and Init takes the path from the
    ''' connection's Name rather than sPath.
    ''' </summary>
    Private Overloads Sub Initialize(ByVal oDB As DAO.Database, ByVal sPath As String) Implements EldeLin.INSINI.Initialize
        If oDB Is Nothing Then
            Dispose()
        Else
            Initialize(sPath, "Ini", Nothing, oDB, goDBEngine())
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the shared INI helpers; no instance state is used.
    ''' </summary>
    Private Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String Implements EldeLin.INSINI.LoadStringFromIniVB6
        Return LoadStringFromIni(sPath, sSection, sItem, sDefault)
    End Function

    Private Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String) Implements EldeLin.INSINI.SaveStringToIniVB6
        SaveStringToIni(sPath, sSection, sItem, sValue)
    End Sub

    Private Function INSINI_LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean Implements EldeLin.INSINI.LoadStringBooleanFromIni
        Return LoadStringBooleanFromIni(sPath, sSection, sItem, bDefault)
    End Function

    Private Sub INSINI_SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean) Implements EldeLin.INSINI.SaveStringBooleanToIni
        SaveStringBooleanToIni(sPath, sSection, sItem, bNewValue)
    End Sub

    ''' <summary>
    ''' Replaces rows in sTable of dbDest with rows of the same table in the database sSourceName,
    ''' limited to sections matching the LIKE pattern sSection when it is not empty. The source is
    ''' reached through a temporary linked table, and the result is True only when the insert
    ''' affected at least one row.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function CopyTableDataFromExternalDB(ByVal dbDest As DAO.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean Implements EldeLin.INSINI.CopyTableDataFromExternalDB
        Const PROC_NAME As String = "CIni.CopyTableDataFromExternalDB" : Dim sNative As String = ""

        Try
            Dim sSQL As String
            Dim tdLinked As dao.TableDef

            ' delete temp table if exists
            dbDest.TableDefs.Refresh()
            ' A link left by an earlier run that stopped before the final DROP is removed first so
            ' the name is free for Append.
            If modDBUtils.DAOTableExists(dbDest, "LinkedTable") Then
                dbDest.TableDefs.Delete("LinkedTable")
            End If
            ' create the linked table
            tdLinked = dbDest.CreateTableDef("LinkedTable", Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value)
            tdLinked.Connect = ";DATABASE=" & sSourceName
            tdLinked.SourceTableName = sTable
            dbDest.TableDefs.Append(tdLinked)

            'delete destination table by section
            sSQL = "DELETE * FROM " & sTable
            ' An empty sSection deletes each row of sTable.
            If sSection <> String.Empty Then sSQL = sSQL & " WHERE Section LIKE '" & modDBUtils.SQLFixup(sSection) & "'"
            dbDest.Execute(sSQL)
            'insert linked table into destination table
            sSQL = "INSERT INTO " & sTable & " SELECT * FROM LinkedTable"
            If sSection <> String.Empty Then sSQL = sSQL & " WHERE Section LIKE '" & modDBUtils.SQLFixup(sSection) & "'"
            dbDest.Execute(sSQL)
            CopyTableDataFromExternalDB = True
            ' RecordsAffected reflects the last Execute, the insert, so a delete followed by an
            ' insert of nothing returns False with the destination rows already gone.
            If dbDest.RecordsAffected = 0 Then CopyTableDataFromExternalDB = False
            ' delete linked table
            dbDest.Execute("DROP TABLE LinkedTable")
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNative)
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNative, False)
        End Try
    End Function
#End Region
End Class
