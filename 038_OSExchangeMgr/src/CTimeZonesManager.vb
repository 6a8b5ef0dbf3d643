Option Explicit On 

Imports EldeLin
Imports OSUtility
Imports System.Windows.Forms

''' <summary>
''' maoTimeZones is indexed by enuNSTimeZone. Slot 0 holds the system zone read from the API. Each
''' other slot comes from a database row, with registry data taking precedence when present.
''' </summary>
Friend Class CTimeZonesManager : Implements INSTimeZoneMgr

    ' Windows version API index requires Windows NT/2000
    Private Enum enuOSIndex
        enuOSFirst = 0
        enuOSWin9x = enuOSFirst
        enuOSWinNT = 1
        enuOSWin2K = 2
        enuOSVista = 3
        enuOSLast = enuOSVista
    End Enum

    ' Registry constant for time zone entry
    Private Const TZ_REG_KEY_NT As String = "SOFTWARE\Microsoft\Windows NT\" & "CurrentVersion\Time Zones\"
    Private Const TZ_REG_KEY_9x As String = "SOFTWARE\Microsoft\Windows\" & "CurrentVersion\Time Zones\"

    ' Collection of time zones are returned via GetNSTimeZones.
    ' This method of grouping time zones together seems to be more efficient than a COLLECTION (VBCOLLECTION)
    ' object (dynamic allocation and de-allocation of time zone objects).
    Private maoTimeZones(74) As CTimeZone

    ' Array of time zone information from the database
    Private masTimeZones(74, 3) As String
    ' Members for property: SystemTimeZone
    Private mnSystemTimeZone As enuNSTimeZone
    ' Database information
    Private Const msJET As String = "Provider=Microsoft.JET.OLEDB.4.0; " & "Data Source="

    Public Sub Terminate()
    End Sub

    ''' <summary>
    ''' An id whose slot is empty returns "". An id outside the array bounds raises instead.
    ''' </summary>
    Private Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String Implements INSTimeZoneMgr.GetTimeZoneDisplayName
        '
        ' Get the display name of the time zone with the passed in nTimeZoneId.
        ' Returns a zero length string if the nTimeZoneId is not valid or not found.
        '
        If Not maoTimeZones(nTimeZoneId) Is Nothing Then
            Return maoTimeZones(nTimeZoneId).DisplayName
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' No null check. The id must refer to a loaded slot.
    ''' </summary>
    Public Function DateInDaylightRange(ByVal nTZId As enuNSTimeZone, ByVal dtDate As Date) As Boolean
        Return maoTimeZones(nTZId).DateInDaylightRange(dtDate)
    End Function

    ''' <summary>
    ''' Equal ids return without touching the array. Otherwise both slots must be loaded.
    ''' </summary>
    Public Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date

        If nTZFrom = nTZTo Then
            Return dDate
        End If

        Return maoTimeZones(nTZFrom).ConvertDateTo(dDate, maoTimeZones(nTZTo), bUseDST)
    End Function

    Private Function INSTimeZoneMgr_ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements INSTimeZoneMgr.ConvertDate
        Return ConvertDate(dDate, nTZFrom, nTZTo, bUseDST)
    End Function

    Public Function ConvertDateToUTC(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements INSTimeZoneMgr.ConvertDateToUTC
        Return maoTimeZones(nTZFrom).ConvertDateToUTC(dDate, bUseDST)
    End Function

    Public Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements INSTimeZoneMgr.ConvertDateFromUTC
        Return maoTimeZones(nTZTo).ConvertDateFromUTC(dUTCDate, bUseDST)
    End Function

    ''' <summary>
    ''' Only a ListBox or a ComboBox is filled. Any other control is left untouched.
    ''' </summary>
    Public Sub FillControl(ByVal oControl As Object, ByVal eTZSelect As enuNSTimeZone)
        Dim oTimeZone As CTimeZone
        Dim nTimeZone As Integer
        Dim oCombo As ComboBox
        Dim oListBox As ListBox
        Dim nIndex As Integer

        If TypeOf (oControl) Is ListBox Then
            ' Get a reference to the control
            oListBox = CType(oControl, ListBox)
            ' Remove all items
            oListBox.Items.Clear()
            ' Add one at a time.
            oListBox.SelectedIndex = -1
            nIndex = 0
            ' Slot 0 (the system zone) is never listed, so passing it as eTZSelect leaves nothing
            ' selected. Every slot in this range must be loaded, or the DisplayName access raises.
            For nTimeZone = enuNSTimeZone.enuTZSystem + 1 To enuNSTimeZone.enuTZLast
                oTimeZone = maoTimeZones(nTimeZone)
                oListBox.Items.Add(New OSUtility.modAppUtils.ListItem(oTimeZone.Id, oTimeZone.DisplayName))
                If oTimeZone.Id = eTZSelect Then
                    ' nIndex matches the item's position because the list was cleared first.
                    oListBox.SelectedIndex = nIndex
                End If
                nIndex += 1
            Next
        ElseIf TypeOf (oControl) Is ComboBox Then
            ' Get a reference to the control
            oCombo = CType(oControl, ComboBox)
            ' Remove all items
            oCombo.Items.Clear()
            oCombo.SelectedIndex = -1
            nIndex = 0
            ' Add one at a time.
            For nTimeZone = enuNSTimeZone.enuTZSystem + 1 To enuNSTimeZone.enuTZLast
                oTimeZone = maoTimeZones(nTimeZone)
                oCombo.Items.Add(New OSUtility.modAppUtils.ListItem(oTimeZone.Id, oTimeZone.DisplayName))
                If oTimeZone.Id = eTZSelect Then
                    oCombo.SelectedIndex = nIndex
                End If
                nIndex += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Passing Nothing makes InitializeInternal open its own connection from sTimeZoneDb and close
    ''' it afterwards. A connection passed in is left open.
    ''' </summary>
    Public Sub InitializeADO(ByVal oTimeZoneDb As CADOConnection, ByVal sTimeZoneDb As String)
        '
        ' Initialize with a database connection (this is fastest method).
        '
        InitializeInternal(oTimeZoneDb, sTimeZoneDb)

    End Sub

    ' Initialize reads the time zone information from the registry, where Windows stores them and
    ' part of the database (table dates - since windows store them as integer/long) and populates
    ' the time zone array maoTimeZones.
    Private Sub InitializeInternal(oDb As CADOConnection, sTimeZoneDb As String)

        Dim nIndex As Integer
        Dim oTimeZone As CTimeZone
        Dim sTZKey As String
        Dim sTZRegId As String
        Dim nTimeZoneId As enuNSTimeZone
        Dim nVersion As enuOSVersion
        Dim sFileLastModified As String
        Dim sSQL As String
        Dim oReader As Common.DbDataReader = Nothing
        Dim nStep As Integer
        Dim bCreateDb As Boolean

        ' Every error is caught and logged, not rethrown, so the array may be left partly filled.
        ' nStep records how far loading got.
        Try
            ' Reset the "system time zone"
            mnSystemTimeZone = enuNSTimeZone.enuTZInvalid

            ' Initialize the time zone array from the database.
            ' Open the SASS.mdb database holding all the time zones
            nStep = 1
            If oDb Is Nothing Then
                oDb = New CADOConnection
                oDb.Open(CADOConnection.FormatDSNJET(sTimeZoneDB))
                bCreateDb = True
            End If

            ' Get the list of timezones from the database
            nStep = 2
            sSQL = "SELECT * FROM TimeZoneInfo ORDER BY TimeZoneId ASC"
            oReader = oDb.GetDataReaderEx(sSQL)

            nStep = 3
            ' Populate the maoTimeZones array; the index can be changed to enuNSTimeZones type
            oTimeZone = New CTimeZone
            ' The system zone is loaded before any rows. LoadFromRegistry ignores the key when the
            ' id is 0.
            oTimeZone.LoadFromRegistry(enuNSTimeZone.enuTZSystem, "")
            maoTimeZones(enuNSTimeZone.enuTZSystem) = oTimeZone

            ' Get the registry key and the database column holding the registry id for this OS version
            nStep = 4
            nVersion = modTradePeriodUtils.GetOSVersion()
            ' Each Windows family stores the registry key name in its own column. An unrecognized
            ' version uses the Vista column.
            Select Case nVersion
                Case enuOSVersion.enuWin95, enuOSVersion.enuWin98, enuOSVersion.enuWinMe, enuOSVersion.enuWin9x
                    sTZKey = TZ_REG_KEY_9x
                    sTZRegId = "RegIDWIN9X"
                Case enuOSVersion.enuWinNT351, enuOSVersion.enuWinNT40, enuOSVersion.enuWinNTx
                    sTZKey = TZ_REG_KEY_NT
                    sTZRegId = "RegIDWINNT"
                Case enuOSVersion.enuWin2000, enuOSVersion.enuWinXP, enuOSVersion.enuWinServer2003
                    sTZKey = TZ_REG_KEY_NT
                    sTZRegId = "RegIDWIN2K"
                Case enuOSVersion.enuWinVista
                    sTZKey = TZ_REG_KEY_NT
                    sTZRegId = "RegIDVISTA"
                Case Else
                    Log("CTimeZoneManager.Initialize: Invalid/not supported operating system detected. Using Vista key settings.")
                    sTZKey = TZ_REG_KEY_NT
                    sTZRegId = "RegIDVISTA"

            End Select

            nStep = 5
            Dim nTimeZoneIdCol As Integer = oReader.GetOrdinal("TimeZoneId")
            Dim nDefaultCol As Integer = oReader.GetOrdinal("DefaultTimeZone")
            ' Throws if the column for this OS is absent, and that error is caught below.
            Dim nRegIDCol As Integer = oReader.GetOrdinal(sTZRegId)

            While oReader.Read()
                oTimeZone = New CTimeZone
                nTimeZoneId = CType(oReader.GetInt32(nTimeZoneIdCol), enuNSTimeZone)
                nStep = 6
                oTimeZone.DefaultTimeZone = oReader.GetBoolean(nDefaultCol)
                nStep = 7

                ' Registry data takes precedence. The database row is used only when the key or
                ' its TZI value is missing.
                If Not oTimeZone.LoadFromRegistry(nTimeZoneId, sTZKey & oReader.GetString(nRegIDCol)) Then
                    nStep = 8
                    ' The reader is still on the same row, so the recordset load reads this zone.
                    oTimeZone.LoadFromRecordset(oReader)
                    nStep = 9
                    nStep = 10
                End If

                ' Add the time zone only if it is a valid one.
                If nTimeZoneId >= 0 And nTimeZoneId <= enuNSTimeZone.enuTZLast Then
                    maoTimeZones(nTimeZoneId) = oTimeZone
                End If
                nStep = 11
            End While

            nStep = 12
            ' Every slot up to UBound must hold an object. The Id test does not guard against an
            ' empty slot.
            For nIndex = LBound(maoTimeZones) To UBound(maoTimeZones)
                If maoTimeZones(nIndex).Id <> enuNSTimeZone.enuTZInvalid Then
                    ' Standard names are compared case-insensitively with slot 0. The first match
                    ' wins, so zones that share a standard name resolve to the lowest id.
                    If StrComp(maoTimeZones(nIndex).StandardName, maoTimeZones(0).StandardName, CompareMethod.Text) = 0 Then
                        mnSystemTimeZone = maoTimeZones(nIndex).Id
                        Exit For
                    End If
                End If
            Next
            ' Failing to identify the system zone is only logged. SystemTimeZone stays
            ' enuIdNotSet.
            If mnSystemTimeZone = enuNSTimeZone.enuTZInvalid Then
                Log("CTimeZoneManager.InitilizeInternal: Failed to identify the system time zone")
            End If
        Catch Exception As Exception
            Log("CTimeZonesManager.InitilizeInternal: Step=" & nStep & ", Error=" & Exception.Message)
            ' Log the informational part.
            If IO.File.Exists(sTimeZoneDB) Then
                ' Get the file last date modified (in local time) - this is the local time of the last time that this file was modified.
                ' Always formatted as month/day/year, whatever the current culture.
                sFileLastModified = IO.File.GetLastWriteTime(sTimeZoneDB).ToString("M/d/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Else
                sFileLastModified = "N/A"
            End If
            Log("CTimeZonesManager.InitilizeInternal: Step=" & nStep & ", Database=" & sTimeZoneDB & ", LastModified=" & sFileLastModified)

            LogError(Exception, Err.Number, Err.Description, False)

        Finally
            If oReader IsNot Nothing Then
                oReader.Close()
            End If

            ' Only a connection opened in this method is closed here.
            If bCreateDb Then
                If oDb IsNot Nothing Then
                    oDb.Close()
                End If
            End If

        End Try
    End Sub

    Public ReadOnly Property SystemTimeZone() As enuNSTimeZone
        Get
            SystemTimeZone = mnSystemTimeZone
        End Get
    End Property

    Public ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone Implements INSTimeZoneMgr.TimeZone
        Get
            ' Returns the slot as is. It is Nothing when that id was never loaded.
            Return maoTimeZones(nTZId)
        End Get
    End Property

    Private Property INSTimeZoneMgr_SystemTimeZone() As enuNSTimeZone Implements INSTimeZoneMgr.SystemTimeZone
        Get
            Return mnSystemTimeZone
        End Get
        Set(ByVal value As enuNSTimeZone)
            ' Lets a caller override the detected system zone.
            mnSystemTimeZone = value
        End Set
    End Property
End Class
