' Static helpers turn a periodicity and compression into a trade-period object and check a
' proposed profile name. Instance members query the profile database's FocusList table, find scan
' lists by name, and read or write each dynamic scan's last-run date in the profile's ini store.
' Every method, and the property getter, runs its work inside a Try whose filter passes native
' exception details to FilterNativeException; when that filter accepts, the error is logged and
' the member returns its type's default (Nothing, False or the zero Date). The dictionary field is
' the symbol cache that the rest of the class fills, and the last-run date stored here is what
' decides whether a cached entry is reloaded.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports EldeLin

Partial Public Class CProfile
    Implements IDisposable
    Implements IWorld

    Public Shared ReadOnly DEF_DATE As Date = New Date(1998, 1, 1)
    ''' <summary>
    ''' Keyed by the exact quoted, comma-separated list-id string handed to LoadDynamicScanSymbols,
    ''' so a single-list key such as "'L1'" and a combined key such as "'L1','L2'" are separate
    ''' entries; CleanupDynamicScanCache empties it.
    ''' </summary>
    Private mcolDynamicScanSymbols As New Dictionary(Of String, CProfile.CDynamicScanSymbols)

    ''' <summary>
    ''' Time-based periodicities are looked up as given; any other periodicity is first reduced by
    ''' GetBasePeriodicity, and the resulting pair is then looked up in goTradePeriodMgr.
    ''' </summary>
    Public Shared Function GetDefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Const PROCEDURE As String = "CProfile.GetDefaultTP"

        Dim nStaticPeriodicity As enuPeriodicity
        Dim nStaticCompression As Short
        Dim sNativeTrace As String = String.Empty
        Try
            If CPeriod.IsTimeBased(nPeriodicity) Then
                nStaticPeriodicity = nPeriodicity
                nStaticCompression = nCompression
            Else
                ' Fills nStaticPeriodicity and nStaticCompression, which the lookup below depends
                ' on; without this call both would keep their default zero values.
                GetBasePeriodicity(nPeriodicity, nCompression, nStaticPeriodicity, nStaticCompression, Nothing)
            End If

            Return OSUtility.goTradePeriodMgr(nStaticPeriodicity, nStaticCompression)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and the first failure shows a message and returns False:
    ''' empty, longer than MAX_PROFILE_LEN, a leading '_', an existing .otp file, then invalid
    ''' file-name characters; for example "_x" is rejected at the underscore check before the disk
    ''' is touched.
    ''' </summary>
    Public Shared Function ValidateProfileName(ByVal sProfileName As String) As Boolean
        Const PROCEDURE As String = "CProfile.ValidateProfileName"
        Dim sText As String
        Dim i As Integer
        Dim j As Integer
        Dim sNativeTrace As String = String.Empty
        Try
            If sProfileName.Length = 0 Then
                MsgBox(TL("Please enter a profile name."), MsgBoxStyle.Exclamation, TL("Invalid profile name"))
                Return False
            ElseIf sProfileName.Length > MAX_PROFILE_LEN Then
                MsgBox(TL("The profile name is too long. The maximum length is %1 characters.", MAX_PROFILE_LEN), MsgBoxStyle.Exclamation, TL("Invalid profile name"))
                Return False
            ElseIf sProfileName.StartsWith("_") Then       ' DO NOT ALLOW PREFIX _ TO START PROFILE NAMES 
                MsgBox(TL("Profile you create cannot begine with an '_' character!"), MsgBoxStyle.Exclamation, TL("Invalid profile name"))
                Return False
            ElseIf System.IO.File.Exists(AppPath & "\PROFILES\" & sProfileName & ".otp") Then
                MsgBox(TL("A profile by that name already exists. Please select a different profile name."), MsgBoxStyle.Exclamation, TL("Profile already exists!"))
                Return False
            Else
                ' Only the first invalid character found triggers the message; the inner loop then
                ' lists every printable invalid character, skipping control characters, which
                ' cannot be shown in the text.
                Dim aInvalid As Char() = System.IO.Path.GetInvalidFileNameChars()
                For i = 0 To aInvalid.Length - 1
                    If sProfileName.Contains(CStr(aInvalid(i))) Then
                        sText = ""
                        For j = 0 To aInvalid.Length - 1
                            If Char.IsControl(aInvalid(j)) = False Then
                                sText = sText & aInvalid(j) & " "
                            End If
                        Next
                        MsgBox(TL("The profile name cannot contain any of the following characters:\n\t\t%1", sText), MsgBoxStyle.Exclamation, TL("Invalid characters in profile!"))
                        Return False
                    End If
                Next
                Return True
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns whether FocusList has a row for the symbol; bStaticSymbol becomes True only when
    ''' that row's StaticLists is non-null and contains '|', so "L1|" gives True while NULL or "L1"
    ''' gives False.
    ''' </summary>
    Public Function InFocusList(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bStaticSymbol As Boolean) As Boolean
        Const PROCEDURE As String = "CProfile.InFocusList"

        Dim rc As dao.Recordset
        Dim sNativeTrace As String = String.Empty
        Try
            rc = goGlobals.gdbProfile.OpenRecordset("SELECT [Symbol],[StaticLists] FROM [FocusList] WHERE symbol = '" & modDBUtils.SQLFixup(sSymbol) & "'")
            ' Not EOF means at least one row matched; only the first row's StaticLists is examined
            ' below.
            InFocusList = Not rc.EOF

            If InFocusList Then
                bStaticSymbol = (Not IsDBNull(rc("StaticLists").Value) AndAlso CStr(rc("StaticLists").Value).Contains("|"))
            Else
                bStaticSymbol = False
            End If

            rc.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Walks the lists from GetLanraFenLists(True) and compares names case-insensitively, so
    ''' "Breakouts" matches "BREAKOUTS"; it stops at the first match and returns False when no name
    ''' matches.
    ''' </summary>
    Public Function HasOmniScanList(ByVal sListName As String) As Boolean
        Dim bHasBranch As Boolean
        Dim sNativeTrace As String = String.Empty

        Try
            For Each oScanList As ILanraFenList In goLanraFen.GetLanraFenLists(True)
                If String.Compare(oScanList.Name, sListName, True) = 0 Then
                    bHasBranch = True
                    Exit For
                End If
            Next
            Return bHasBranch

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
        End Try
    End Function

#Region "Dynamic Scans"

    ''' <summary>
    ''' Stored in the "DynamicScan" section under the key "&lt;scanId&gt;_LastRunDate"; the getter
    ''' falls back to 1/1/1900 when the key is absent. LoadDynamicScanSymbols compares this value
    ''' with a cached LastRun to decide whether to reload.
    ''' </summary>
    Public Property DynamicScanLastRunDate(ByVal sScanId As String) As Date
        Get
            Const PROCEDURE As String = "CProfile.DynamicScanLastRunDate"

            Dim sNativeTrace As String = String.Empty
            Try
                ' LOAD DATA.
                DynamicScanLastRunDate = moIni.LoadData("DynamicScan", sScanId & "_LastRunDate", #1/1/1900#)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeTrace)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeTrace, False)
            End Try
        End Get

        Set(ByVal Value As Date)

            ' Unlike the getter, the setter has no Try, so a failure in SaveData reaches the
            ' caller.
            moIni.SaveData("DynamicScan", sScanId & "_LastRunDate", Value)
        End Set
    End Property

#End Region
End Class
