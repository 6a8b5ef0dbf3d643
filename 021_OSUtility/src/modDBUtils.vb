' Keeps a Jet (Access) database file compacted, and supplies culture-fixed number and date text,
' SQL fragment builders, DAO schema and record helpers, and null-screening readers for OLE DB, SQL
' Server and generic data readers. CompactDatabase asks NeedToCompact, which bumps an open count
' and compares the file length with the length saved after the last compaction. If a compaction is
' due, it calls DBCompact to rebuild the file through .cpy, .cmp and .old siblings, and then
' UpdateCompactedStatistics to store the new baseline through the same CIni section. The layouts
' written by DateFormatToUS and DateFormatToUSFull are the fixed-position layouts DateStringToUS
' and DateStringToUSFull read back. Most methods wrap their body in a Catch filtered by
' FilterNativeException and log through LogError; when the filter accepts an exception, a function
' falls through and returns its type's default (Nothing, 0, False or DateTime.MinValue).
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports OSUtility.modUtility
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.IO
Imports EldeLin.modOTError

''' <summary>
''' Everything in a Module is shared, so moUSCultureInfo is a single instance used by every
''' conversion below. gsDSN ends with "Data Source=" and is meant to have a Jet database file path
''' appended to it. Mode=Share Deny None lets other connections open the same file while this one is
''' open.
''' </summary>
Public Module modDBUtils
    '***************
    '* GLOBALS
    '***************
    '-- Database constants
    Public Const gsDSN As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                    "Jet OLEDB:Engine Type=5;" & _
                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                    "Jet OLEDB:Create System Database=False;" & _
                    "Jet OLEDB:Database Locking Mode=1;" & _
                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                    "Jet OLEDB:Encrypt Database=False;" & _
                    "Jet OLEDB:Global Bulk Transactions=1;" & _
                    "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                    "Jet OLEDB:Registry Path=;" & _
                    "Jet OLEDB:SFP=False;" & _
                    "Jet OLEDB:System database=;" & _
                    "Extended Properties=;" & _
                    "Mode=Share Deny None;" & _
                    "Persist Security Info=False;" & _
                    "Data Source="


    ''' <summary>
    ''' Composite format string for String.Format. Its arguments fill, in order: user id, password,
    ''' network library, server, database, connect timeout in seconds and application name. The pool
    ''' ceiling stays fixed at 1000 connections.
    ''' </summary>
    Private Const gsDSNFormatSQL As String = "User id={0};Password={1};Network Library={2};" & _
        "Data Source={3};Initial Catalog={4};Connect Timeout={5};Application Name={6};" & _
        "Max Pool Size=1000"

    'Access
    Private Const INI_SECT_COMPACT As String = "Compact Database"         'Section where compact information is stored
    ''' <summary>
    ''' Boolean read by NeedToCompact; when True, compaction happens whatever the size.
    ''' UpdateCompactedStatistics writes False back after a successful run.
    ''' </summary>
    Private Const INI_ITEM_COMPACTFORCED As String = "Force"             'Tells FETCH to compact on next start
    ''' <summary>
    ''' File length in bytes recorded right after the last successful compaction; NeedToCompact
    ''' measures growth against it.
    ''' </summary>
    Private Const INI_ITEM_COMPACTSIZE As String = "Last file size"       'File size umptimized.  Used to determine compact interval
    ''' <summary>
    ''' Incremented and saved by the first NeedToCompact overload on each call, and reset to 0 by
    ''' UpdateCompactedStatistics.
    ''' </summary>
    Private Const INI_ITEM_COMPACTCOUNT As String = "Open count"          'Number of times opened.  Used to determine compact interval

    '-- SQL Server
    Private Const MAX_DB_SIZE As Long = 2000000000 '-- 2,000,000,000 bytes

    'Regional Support
    Private moUSCultureInfo As New System.Globalization.CultureInfo("EN-US", False)

#Region "Compaction -- Access Only"
    '***********************************************************************
    'Procedure: CompactDatabase
    'Purpose: declare the functions to get the information from oini file
    '***********************************************************************
    Public Sub CompactDatabase(ByVal sDBPath As String, ByVal sINITable As String)
        ' Runs the check, compact and record cycle for one database file. The settings come from a
        ' CIni built from the database path and sINITable. Nothing is returned to say whether a
        ' compaction happened.
        Dim sNativeException As String = String.Empty
        ' The Catch runs only when FilterNativeException returns True for the exception; otherwise
        ' the exception goes on to the caller. Filters run before the Finally blocks nested inside
        ' this Try, so the write-time restore below happens after the filter has looked at the
        ' exception but before LogError writes anything.
        Try

            Dim oFileDB As New FileInfo(sDBPath)

            ' A missing file ends the call before the write time is read, so nothing is restored
            ' or logged.
            If Not oFileDB.Exists Then
                Exit Sub
            End If

            Dim oINI As CIni

            'Bug FETCH 4685: We should not compact the database if we are not the owner of it, specially
            'if the there is an attempt to compact it by another user/process which may have it opened which would
            'cause an error.
            Dim nLastWriteTime As Date = oFileDB.LastWriteTimeUtc

            ' The UTC write time captured above is put back in this Try's Finally whether the
            ' compaction ran, was skipped or threw, so the file's timestamp reads as unchanged
            ' afterwards.
            Try
                oINI = New CIni(sDBPath, sINITable)
                ' NeedToCompact gets the fixed section name, so the open count it increments lives
                ' in the same section that UpdateCompactedStatistics later rewrites.
                If NeedToCompact(oINI, INI_SECT_COMPACT, sDBPath) Then
                    ' The settings object is released before DBCompact copies, moves and replaces
                    ' the file. A new one is built afterwards against whatever file then sits at
                    ' sDBPath.
                    oINI.Dispose()
                    If DBCompact(sDBPath) Then
                        oINI = New CIni(sDBPath, sINITable)
                        ' Statistics are refreshed only when DBCompact returned True, so a failed
                        ' run keeps the old length, force flag and open count.
                        UpdateCompactedStatistics(oINI, INI_SECT_COMPACT, sDBPath)
                        oINI.Dispose()
                    End If
                Else
                    oINI.Dispose()
                End If
            Finally
                'Be sure to restore the file write time at the end to prevent from notifications of 
                'files being written.
                IO.File.SetLastWriteTimeUtc(sDBPath, nLastWriteTime)
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            ' A Catch block fills the Visual Basic Err object from the caught exception, so
            ' Err.Number and Err.Description describe ex. The native details gathered by the
            ' filter are appended after the managed stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub


    '***********************************************************************
    'Procedure: DBCompact
    'Purpose: compact a Microsoft Access (Jet) database
    '***********************************************************************
    Public Function DBCompact(ByVal sPath As String) As Boolean
        ' Returns True only after the compacted file is in place at sPath and the .old and .cpy
        ' files have been removed. Any exception inside the steps is logged and swallowed, leaving
        ' the result False. The sibling names come from Path.ChangeExtension, so data\main.mdb
        ' uses main.old, main.cmp and main.cpy in the same folder.
        Dim sNativeException As String = String.Empty
        Try

            Dim tFileDB As FileInfo
            Dim tFileBKP As FileInfo = Nothing
            Dim tFileCMP As FileInfo
            Dim sBKPDB As String
            Dim sCMPDB As String
            Dim sCPYDB As String
            ' nLabel records the last step that finished: 0 before the copy, 2 after the copy,
            ' then 3 to 6 as each later step completes. The inner Catch reads it to tell a failed
            ' compaction (still 2) from a failure after the original was renamed (4).
            Dim nLabel As Integer = 0

            'Set the original file properties
            tFileDB = New FileInfo(sPath)

            ' An absent file returns False before the Try, so the write-time restore in the
            ' Finally is never reached.
            If Not tFileDB.Exists Then
                Exit Function
            End If

            'Bug FETCH 4685: We should not compact the database if we are not the owner of it, specially
            'if the there is an attempt to compact it by another user/process which may have it opened which would
            'cause an error.
            Dim nLastWriteTime As Date = tFileDB.LastWriteTimeUtc

            ' The outer Finally puts the pre-compaction write time back on whatever file sits at
            ' sPath when the steps end. After a success that is the new compacted file, because
            ' Exit Function still runs the Finally.
            Try
                Try
                    sBKPDB = Path.ChangeExtension(sPath, ".old")
                    sCMPDB = Path.ChangeExtension(sPath, ".cmp")
                    sCPYDB = Path.ChangeExtension(sPath, ".cpy")

                    'Set the new file properties
                    tFileBKP = New System.IO.FileInfo(sBKPDB)

                    'Delete wrongly created bck or cmp files.
                    If tFileBKP.Exists Then
                        ' Leftover .old or .cmp files from an interrupted earlier run are removed
                        ' first. The later MoveTo into .old needs that name free, and so does the
                        ' compaction into .cmp.
                        tFileBKP.Delete()
                    End If

                    tFileCMP = New System.IO.FileInfo(sCMPDB)

                    If tFileCMP.Exists Then
                        tFileCMP.Delete()
                    End If

                    'Copy db file that needs to compact
                    IO.File.Copy(sPath, sCPYDB, True)
                    ' The original is compacted from a copy, and the copy overwrites any stale
                    ' .cpy. Reaching this point marks the copy as done. The next call, on the
                    ' shared goDBEngine object, writes the compacted result to .cmp in the
                    ' dbVersion40 format using the given locale string, and only reads the .cpy.
                    nLabel = 2

                    'Open engine type 5.0
                    goDBEngine.CompactDatabase(sCPYDB, sCMPDB, _
                        ";LANGID=0x0409;CP=1252;COUNTRY=0", dao.DatabaseTypeEnum.dbVersion40)
                    'Error with file(for some reason) it will just not be affected by the compact.  Make a copy and then compact.

                    nLabel = 3

                    'Rename the old version of the database to BKP then compact the fine .cmp version.
                    tFileDB.MoveTo(sBKPDB)

                    ' From here the original exists only as .old until the .cmp file is moved to
                    ' sPath. This is the window the Catch repairs by moving .old back.
                    nLabel = 4

                    'Make sure original file is gone before renaming new file
                    If IO.File.Exists(sPath) Then
                        ' After a successful rename the path is normally free. Anything still
                        ' there is logged and deleted, because MoveTo throws when its target
                        ' already exists.
                        Log("DBCompact (I): The file " & sPath & " should not exist after renaming it to .OLD")
                        IO.File.Delete(sPath)
                    End If

                    'Rename
                    tFileCMP.MoveTo(sPath)

                    ' The compacted file now occupies sPath, so a failure from here on triggers no
                    ' restore; the remaining steps only clean up.
                    nLabel = 5

                    'clean up.  Delete .ldb and .old files
                    tFileBKP.Delete()

                    nLabel = 6

                    IO.File.Delete(sCPYDB)

                    ' Exit Function leaves with True; the outer Finally still restores the write
                    ' time on the new file.
                    DBCompact = True
                    Exit Function

                Catch ex As Exception
                    'Won't compact database, then there is something wrong with it.
                    'Delete all DB and Index File.  When the new application runs
                    'a normal database will be created.
                    If nLabel = 2 Then
                        ' A failure while nLabel is still 2 happened in the compaction call
                        ' itself, since the copy had finished and the rename had not begun, and it
                        ' is logged as a corrupt database. Failures at every other step log the
                        ' step number and the error text instead.
                        Log("")
                        Log("xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx")
                        Log("DBCompact: The database '" & sPath & "' is CORRUPT!" & vbCrLf & _
                            "It cannot be repaired: " & Err.Description)
                        Log("xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx")
                    Else
                        ' Format with an empty format string renders the integer as plain digits,
                        ' giving text such as "DBCompact: nLabel=4" followed by the error.
                        Log("DBCompact: nLabel=" & Format(nLabel, "") & " " & Err.Description)
                    End If

                    '3 equals the file has been compacted(or we are assuming that part worked) Than if there is an error we need to create the file back.
                    If nLabel = 4 Then
                        'Make sure original file is gone before renaming new file
                        If IO.File.Exists(sPath) Then
                            ' Only at step 4 is the original parked under .old with nothing
                            ' compacted in its place, so .old is moved back to sPath. At every
                            ' other step, sPath holds either the untouched original or the new
                            ' compacted file.
                            Log("DBCompact (II): The file " & sPath & " should not exist after renaming it to .OLD")
                            IO.File.Delete(sPath)
                        End If

                        tFileBKP.MoveTo(sPath)
                    End If
                End Try
            Finally
                'Be sure to restore the file write time at the end to prevent from notifications of 
                'files being written.
                IO.File.SetLastWriteTimeUtc(sPath, nLastWriteTime)
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            ' When the filter accepts an exception thrown outside the inner Try, such as by the
            ' Finally, the function returns False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Procedure: NeedToCompact
    'Purpose: check if the database need to be compact or not
    '***********************************************************************
    Public Function NeedToCompact(ByVal oINI As CIni, ByVal sSection As String, ByVal sPathDB As String) As Boolean
        ' Decides from three tests, any one of which is enough: the force flag, a length above
        ' 1,900,000,000 bytes, or the current length divided by 6 exceeding the length saved after
        ' the last compaction. With 100,000,000 saved, a 700,000,000-byte file gives about
        ' 116,666,667 and compacts, while 540,000,000 gives 90,000,000 and does not. A missing
        ' saved length reads as 0, so any non-empty file qualifies then.
        Dim sNativeException As String = String.Empty
        Try

            Dim nOpenCount As Long
            Dim nFileSize As Long
            Dim bForceCompact As Boolean
            Dim nCurrentFileSize As Long
            Dim nOptSize As Long
            Dim nLimitSize As Long
            Dim nLimitOpenCount As Long

            Dim oFileDB As FileInfo = Nothing

            oFileDB = New FileInfo(sPathDB)

            ' A missing file returns False before the open count is touched, so the count only
            ' advances for files that exist.
            If Not oFileDB.Exists Then
                NeedToCompact = False
                Exit Function
            End If

            'Set the database limit size
            nLimitSize = 1900000000

            'Increment the number of times the database is opened
            nOpenCount = oINI.LoadData(sSection, INI_ITEM_COMPACTCOUNT, 0) + 1
            ' The incremented count is written back on every call, including calls that go on to
            ' compact, before UpdateCompactedStatistics sets it to 0.
            oINI.SaveData(sSection, INI_ITEM_COMPACTCOUNT, nOpenCount)

            'Did the user tell us to compact
            bForceCompact = oINI.LoadData(sSection, INI_ITEM_COMPACTFORCED, False)

            'find the current database file size
            nCurrentFileSize = oFileDB.Length

            'Get the optimized database file size since last compact
            nOptSize = oINI.LoadData(sSection, INI_ITEM_COMPACTSIZE, 0)

            'Was a compact forced ?
            'OR has database size reached the limit??
            'OR have we open the database enough times to warrant a compact ?

            NeedToCompact = bForceCompact Or _
                            nCurrentFileSize > nLimitSize Or _
                            nCurrentFileSize / 6 > nOptSize

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Procedure: NeedToCompact 2
    '-- Call this function instead if you want to specify the number of times the
    '-- file size can increase before compacting the database
    'Purpose: check if the database need to be compact or not
    '***********************************************************************
    Public Function NeedToCompact(ByVal oINI As CIni, ByVal sPathDB As String, ByVal nSizeIncreaseTimes As Integer) As Boolean
        ' Uses the same tests as the other overload, but with a growth factor chosen by the
        ' caller. It reads the fixed compaction section and leaves the open count alone. With a
        ' factor of 4 and 100,000,000 saved, compaction starts once the file passes 400,000,000
        ' bytes. Because / yields a Double, a factor of 0 makes the quotient infinite and the test
        ' true for any non-empty file; a 0-byte file gives NaN and the test is false.
        Dim sNativeException As String = String.Empty
        Try

            Dim nFileSize As Long
            Dim bForceCompact As Boolean
            Dim nCurrentFileSize As Long
            Dim nOptSize As Long
            Dim nLimitSize As Long

            Dim oFileDB As FileInfo = Nothing

            oFileDB = New FileInfo(sPathDB)

            If Not oFileDB.Exists Then
                NeedToCompact = False
                Exit Function
            End If

            'Set the database limit size
            nLimitSize = 1900000000

            'Did the user tell us to compact
            bForceCompact = oINI.LoadData(INI_SECT_COMPACT, INI_ITEM_COMPACTFORCED, False)

            'find the current database file size
            nCurrentFileSize = oFileDB.Length

            'Get the optimized database file size since last compact
            nOptSize = oINI.LoadData(INI_SECT_COMPACT, INI_ITEM_COMPACTSIZE, 0)

            'Was a compact forced ?
            'OR has database size reached the limit??
            'OR have we open the database enough times to warrant a compact ?

            NeedToCompact = bForceCompact Or _
                            nCurrentFileSize > nLimitSize Or _
                            nCurrentFileSize / nSizeIncreaseTimes > nOptSize

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Procedure: UpdateCompactedStatistics
    'Purpose:
    '***********************************************************************
    Public Sub UpdateCompactedStatistics(ByVal oIni As CIni, ByVal sSection As String, ByVal sPathDB As String)
        ' Records the post-compaction baseline that NeedToCompact measures against: the force flag
        ' is cleared, the open count is zeroed and the current length is stored. It must run after
        ' the compacted file is in place, because the length it saves becomes the base for later
        ' growth checks. A missing file leaves the stored values as they were.
        Dim sNativeException As String = String.Empty
        Try

            Dim nFileSize As Long
            Dim oFileDB As FileInfo = Nothing

            oFileDB = New FileInfo(sPathDB)

            If Not oFileDB.Exists Then
                Exit Sub
            End If

            'Set Statistic values after compacting the database
            oIni.SaveData(sSection, INI_ITEM_COMPACTFORCED, False)
            oIni.SaveData(sSection, INI_ITEM_COMPACTCOUNT, 0)

            'Get database file size
            nFileSize = oFileDB.Length

            'Save database file size
            oIni.SaveData(sSection, INI_ITEM_COMPACTSIZE, nFileSize)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

#End Region


    '***********************************************************************
    'Function: SQLFixup
    'Purpose: make a string SQL safe, return back safe string
    '***********************************************************************
    Public Function SQLFixup(ByVal sStr As String) As String
        ' Doubles every single quote so the value can sit inside a quoted SQL literal, turning
        ' it's into it''s. Nothing yields an empty string. Every other character, double quotes
        ' and brackets included, passes through unchanged.
        Dim sNativeException As String = String.Empty
        Try
            If sStr Is Nothing Then
                Return ""
            End If

            SQLFixup = sStr.Replace("'", "''")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: Numeric to US for UK regions
    'Purpose: return back the safe numeric in US
    Public Function NumericToUS(ByVal fValue As Single) As String
        ' The custom pattern gives at least one integer digit, up to 29 fractional digits, no
        ' group separator and no trailing zeros. moUSCultureInfo fixes the decimal separator as a
        ' period on any machine. So 1234.5 gives "1234.5", 3 gives "3" and 0.25 gives "0.25".
        Dim sNativeException As String = String.Empty
        Try
            Return fValue.ToString("0.#############################", moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: Numeric to US for UK regions
    'Purpose: return back the safe numeric in US
    Public Function NumericToUS(ByVal dValue As Double) As String
        ' Same pattern and culture as the Single overload, applied to a Double.
        Dim sNativeException As String = String.Empty
        Try
            Return dValue.ToString("0.#############################", moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: Numeric to US for UK regions
    'Purpose: return back the safe numeric in US
    Public Function NumericToUS(ByVal nValue As Integer) As String
        ' Integers use the culture's general format: plain digits with a leading minus sign, so
        ' -1500 gives "-1500".
        Dim sNativeException As String = String.Empty
        Try
            Return nValue.ToString(moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function
    '***********************************************************************
    'Function: Numeric to US for UK regions
    'Purpose: return back the safe numeric in US
    Public Function NumericToUS(ByVal cValue As Decimal) As String
        ' Decimal keeps its stored scale under the general format, so 1.50D gives "1.50" and 1.5D
        ' gives "1.5". The culture guarantees only the period as separator.
        Dim sNativeException As String = String.Empty
        Try
            Return cValue.ToString(moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function
    '***********************************************************************
    'Function: Numeric to US for UK regions
    'Purpose: return back the safe numeric in US
    Public Function BooleanToUS(ByVal bValue As Boolean) As String
        ' Returns the words True or False whatever the culture. IIf hands back an Object that
        ' Option Strict Off converts to the String result.
        Dim sNativeException As String = String.Empty
        Try
            Return IIf(bValue, "True", "False")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function


    '-- US numeric to numeric
    Public Function StringToNumericUS(ByVal sData As String) As Single
        ' NumberStyles.Any accepts, read as en-US, leading and trailing signs, whitespace,
        ' parentheses for negatives, group separators, a decimal point, an exponent and the dollar
        ' sign, so "(1,234.5)" parses to -1234.5. Text that still fails raises an exception; if
        ' the filter accepts it, 0 comes back.
        Dim sNativeException As String = String.Empty
        Try
            StringToNumericUS = Single.Parse(sData, Globalization.NumberStyles.Any, moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '-- US numeric to numeric
    Public Function StringToDoubleUS(ByVal sData As String) As Double
        ' Double counterpart with the same accepted styles, so "1.5E3" parses to 1500.
        Dim sNativeException As String = String.Empty
        Try
            StringToDoubleUS = Double.Parse(sData, Globalization.NumberStyles.Any, moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function
    '-- US numeric to numeric
    Public Function StringToDecimalUS(ByVal sData As String) As Decimal
        ' Decimal counterpart; an exponent is accepted too, so "2.5E2" gives 250.
        Dim sNativeException As String = String.Empty
        Try
            StringToDecimalUS = Decimal.Parse(sData, Globalization.NumberStyles.Any, moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function
    '-- US numeric to numeric
    Public Function StringToIntegerUS(ByVal sData As String) As Integer
        ' Integer counterpart. A decimal point is accepted only when the fractional digits are all
        ' zero, so "12.00" gives 12 while "12.5" fails, as does any value outside the Integer
        ' range.
        Dim sNativeException As String = String.Empty
        Try
            StringToIntegerUS = Integer.Parse(sData, Globalization.NumberStyles.Any, moUSCultureInfo)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DateFormatToUS
    'Purpose: return back the safe date formate in US
    '***********************************************************************
    Public Function DateFormatToUS(ByVal dDate As DateTime) As String
        ' Builds MM/dd/yyyy HH:mm:ss from the separate parts on a 24-hour clock, each part
        ' zero-padded and independent of the current culture. Day 5 of month 3 at 14:07:09 starts
        ' "03/05/" and ends " 14:07:09". DateStringToUS reads this layout back, and CreateDBField
        ' uses it for date defaults.
        Dim sNativeException As String = String.Empty
        Try
            DateFormatToUS = Format(Month(dDate), "00") & "/" & _
                Format(DateAndTime.Day(dDate), "00") & "/" & _
                Format(Year(dDate), "0000") & " " & _
                Format(Hour(dDate), "00") & ":" & _
                Format(Minute(dDate), "00") & ":" & _
                Format(Second(dDate), "00")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DateStringToUS
    'Purpose: Convert date string into the date object 
    '***********************************************************************
    Public Function DateStringToUS(ByVal sDate As String) As DateTime
        ' Reads fixed character positions instead of parsing separators. With Mid's 1-based
        ' indexes, characters 1-2 are the month, 4-5 the day and 7-10 the year. The separators
        ' themselves are never checked, so text in MM-dd-yyyy form reads the same as MM/dd/yyyy.
        Dim sNativeException As String = String.Empty
        Try
            Dim nYear As Integer
            Dim nMonth As Integer
            Dim nDay As Integer
            Dim nHour As Integer
            Dim nMin As Integer
            Dim nSec As Integer

            nMonth = Integer.Parse(Mid(sDate, 1, 2))
            nDay = Integer.Parse(Mid(sDate, 4, 2))
            nYear = Integer.Parse(Mid(sDate, 7, 4))

            ' Ten characters or fewer means a date only, returned at midnight. Longer text must
            ' carry the hour, minute and second at characters 12-13, 15-16 and 18-19.
            If sDate.Length > 10 Then
                nHour = Integer.Parse(Mid(sDate, 12, 2))
                nMin = Integer.Parse(Mid(sDate, 15, 2))
                nSec = Integer.Parse(Mid(sDate, 18, 2))

                Dim dTemp As New Date(nYear, nMonth, nDay)

                ' The time is added as a TimeSpan, so an hour of 24 is not rejected and rolls the
                ' result into the next day.
                Return dTemp.Add(New TimeSpan(nHour, nMin, nSec))
            Else
                Return New Date(nYear, nMonth, nDay)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DateFormatToUSFull
    'Purpose: return back the safe date formate in US
    '***********************************************************************
    Public Function DateFormatToUSFull(ByVal dDate As DateTime) As String
        ' Same layout as DateFormatToUS plus a period and three-digit milliseconds, so 7 ms
        ' becomes ".007"; DateStringToUSFull reads it back.
        Dim sNativeException As String = String.Empty
        Try
            DateFormatToUSFull = Format(Month(dDate), "00") & "/" & _
                Format(DateAndTime.Day(dDate), "00") & "/" & _
                Format(Year(dDate), "0000") & " " & _
                Format(Hour(dDate), "00") & ":" & _
                Format(Minute(dDate), "00") & ":" & _
                Format(Second(dDate), "00") & "." & Format(dDate.Millisecond, "000")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DateStringToUSFull
    'Purpose: Convert date string into the date object 
    '***********************************************************************
    Public Function DateStringToUSFull(ByVal sDate As String) As DateTime
        ' Uses the same fixed positions as DateStringToUS. The milliseconds are taken from
        ' whatever follows the first period at or after 0-based index 19, the character right
        ' after the seconds.
        Dim sNativeException As String = String.Empty
        Try
            Dim nYear As Integer
            Dim nMonth As Integer
            Dim nDay As Integer
            Dim nHour As Integer
            Dim nMin As Integer
            Dim nSec As Integer
            Dim nMilliSec As Integer

            nMonth = Integer.Parse(Mid(sDate, 1, 2))
            nDay = Integer.Parse(Mid(sDate, 4, 2))
            nYear = Integer.Parse(Mid(sDate, 7, 4))

            If sDate.Length > 10 Then
                nHour = Integer.Parse(Mid(sDate, 12, 2))
                nMin = Integer.Parse(Mid(sDate, 15, 2))
                nSec = Integer.Parse(Mid(sDate, 18, 2))

                ' IndexOf returns -1 when there is no period, which leads to the 0 ms branch. The
                ' digits after the period are parsed as a whole number of milliseconds, so ".045"
                ' gives 45 and ".5" gives 5.
                Dim nPeriod As Integer = sDate.IndexOf("."c, 19)
                If nPeriod > 0 Then
                    nMilliSec = Integer.Parse(sDate.Substring(nPeriod + 1))
                Else
                    nMilliSec = 0
                End If

                Dim dTemp As New Date(nYear, nMonth, nDay)
                ' The five-argument TimeSpan takes days first, so zero days plus the hour, minute,
                ' second and millisecond are added to the midnight date.
                Return dTemp.Add(New TimeSpan(0, nHour, nMin, nSec, nMilliSec))
            Else
                Return New Date(nYear, nMonth, nDay)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    ''' <summary>
    ''' Rounds Down a given date to seconds removing milliseconds
    ''' to facilitate comparisons when milliseconds are not important.
    ''' </summary>
    ''' <param name="dDate">Date to be rounded down to seconds</param>
    ''' <returns>Date with milliseconds removed (set to 0)</returns>
    ''' <remarks>Rounding Down is the same as truncating milliseconds without rounding to the closest second up or down.</remarks>
    Public Function RoundDateToSeconds(ByVal dDate As System.DateTime) As System.DateTime
        ' Rebuilding from the six parts drops the milliseconds and any smaller ticks. The result's
        ' Kind is Unspecified even when the input was Utc or Local.
        Dim sNativeException As String = String.Empty
        Try
            Return New System.DateTime(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: SafeTableName
    'Purpose: Make sure the SDM database names are safe to use and
    'do not include periods, spaces, etc.
    '***********************************************************************
    Public Function SafeTableName(ByVal sTableName As String) As String
        ' Strips exactly nine characters wherever they occur: the single and double quote, both
        ' square brackets, the vertical bar, the backquote, the period, the exclamation mark and
        ' the semicolon. Everything else, spaces included, is kept, so "My.Table [1]" becomes
        ' "MyTable 1". A Nothing argument fails on the first Replace.
        Dim sNativeException As String = String.Empty
        Try
            sTableName = sTableName.Replace("'", "")
            sTableName = sTableName.Replace("""", "")
            sTableName = sTableName.Replace("[", "")
            sTableName = sTableName.Replace("]", "")
            sTableName = sTableName.Replace("|", "")
            sTableName = sTableName.Replace("`", "")
            sTableName = sTableName.Replace(".", "")
            sTableName = sTableName.Replace("!", "")
            sTableName = sTableName.Replace(";", "")

            Return sTableName
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: ScreenForNull
    'Parameters: ByVal rsField as Field object
    'Purpose: return back the field value if nothing found than return the empty string
    '***********************************************************************
    Public Function ScreenForNull(ByVal oField As Object, ByVal oDefault As Object) As Object
        ' Only DBNull.Value is replaced by oDefault. Nothing is not DBNull and comes back as
        ' Nothing, and every other value is returned as the same object without conversion.
        ' Callers rely on Option Strict Off to convert the Object result.
        Dim sNativeException As String = String.Empty
        Try
            If IsDBNull(oField) Then
                Return oDefault
            End If
            Return oField
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DateStringToNS
    'Purpose: Convert No Separator date string "YYYYMMDD" into the date object
    '***********************************************************************
    Public Function DateStringToNS(ByVal sNSDate As String) As DateTime
        ' Expects year, month and day as eight digits in yyyyMMdd order. Only the first character
        ' is tested, and a non-digit there returns DateTime.MinValue. An empty string fails on
        ' Chars(0), and short or malformed text fails in Substring or Integer.Parse.
        Dim sNativeException As String = String.Empty
        Try
            If Not Char.IsDigit(sNSDate.Chars(0)) Then
                Return DateTime.MinValue
            End If
            Dim nYear, nMonth, nDay As Integer
            nYear = Integer.Parse(sNSDate.Substring(0, 4))
            nMonth = Integer.Parse(sNSDate.Substring(4, 2))
            nDay = Integer.Parse(sNSDate.Substring(6, 2))
            Return New Date(nYear, nMonth, nDay)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Purpose: build table list for column selections in query
    '***********************************************************************
    Public Sub BuildSQLColumnList(ByVal asSourceCols() As String, ByVal asDestCols() As String, ByVal asTables() As String, ByVal bSameColumns As Boolean, ByVal bTempTables As Boolean, ByRef sColumnList As String)
        ' Appends to whatever sColumnList already holds, and the final trailing comma is cut, so
        ' at least one entry must be produced. With bSameColumns, each entry is Table.[Column], or
        ' Table_Temp.[Column] when bTempTables is set and the table name lacks "Symbols". Without
        ' bSameColumns, the entry is [name] taken from asDestCols at the same index. So
        ' "Orders.Qty" with tables {"Orders"} and both flags set gives "Orders_Temp.[Qty]".
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer
            Dim z As Integer
            Dim asArray() As String
            '--------------------------------------------------------------------------
            'find the columns that need to selected, add selection table name.column name to columnlist
            '--------------------------------------------------------------------------
            For x = 0 To asSourceCols.Length - 1
                ' Bracketed names are split on "].[" so periods inside the brackets survive.
                ' "[Order.Lines].[Qty]" splits into "[Order.Lines" and "Qty]", and the next two
                ' lines trim the outer brackets.
                If asSourceCols(x).StartsWith("[") AndAlso asSourceCols(x).EndsWith("]") Then
                    asArray = asSourceCols(x).Split(New String() {"].["}, StringSplitOptions.None)
                    If asArray.Length > 0 Then
                        asArray(0) = asArray(0).Remove(0, 1)
                        asArray(1) = asArray(1).Remove(asArray(1).Length - 1)
                    End If
                Else
                    ' Unbracketed names split on every period, and only the first two parts, table
                    ' and column, are used.
                    asArray = asSourceCols(x).Split(".".ToCharArray())
                End If

                For z = 0 To asTables.Length - 1
                    ' CompareTo is case-sensitive, so "orders" does not match "Orders". A table
                    ' listed twice in asTables adds the column twice.
                    If asArray(0).CompareTo(asTables(z)) = 0 Then
                        '-- Add table name to distinguish columns
                        If bSameColumns Then

                            'Table name_Temp is used for compare purposes only,
                            'not for data import
                            'Correction to make sure Symbols_Temp.col1 is not
                            'selected for Symbols table since its non existant
                            If bTempTables Then
                                ' Tables whose name contains "Symbols" keep their own name even in
                                ' temp mode.
                                If asArray(0).Contains("Symbols") Then
                                    sColumnList = sColumnList & SQLFixup(asArray(0).ToString()) & ".[" & SQLFixup(asArray(1).ToString()) & "],"
                                Else
                                    sColumnList = sColumnList & SQLFixup(asArray(0).ToString()) & "_Temp" & ".[" & SQLFixup(asArray(1).ToString()) & "],"
                                End If
                            Else
                                sColumnList = sColumnList & SQLFixup(asArray(0).ToString()) & ".[" & SQLFixup(asArray(1).ToString()) & "],"
                            End If
                        Else
                            ' The destination name is taken by position, so asDestCols must line
                            ' up with asSourceCols index for index.
                            sColumnList = sColumnList & "[" & SQLFixup(asDestCols(x).ToString()) & "],"
                        End If
                    End If
                Next
            Next

            '-- Discard the last comma
            sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    '***********************************************************************
    'Purpose: build table list for column selections in query based on 
    'the columns in the data structure and the column to be used for comparison
    '***********************************************************************
    Public Sub BuildSQLColumnList(ByVal drcSelectRows As DataRowCollection, ByVal anColumnPosn() As Integer, ByVal asColumnKey() As String, _
        ByVal bTempTables As Boolean, ByRef sColumnList As String)
        ' Writes the key columns first, as given, then reads column names from the rows. For each
        ' row and each position in anColumnPosn, the trimmed cell text is appended as [name]
        ' unless it equals a key, ignoring case. Names repeated across rows are appended again,
        ' and the final comma cut needs at least one entry. Keys {"ID"} with cells "Name" and "id
        ' " give " [ID], [Name]".
        Dim sNativeException As String = String.Empty
        Try
            Dim x, y As Integer
            Dim sColumn As String
            Dim drRow As DataRow
            Dim bAdd As Boolean

            '-- Add key columns first
            For x = 0 To asColumnKey.Length - 1
                sColumnList &= " [" & asColumnKey(x) & "],"
            Next

            '--------------------------------------------------------------------------
            'find the columns that need to selected, add selection table name.column name to columnlist
            '--------------------------------------------------------------------------
            For x = 0 To drcSelectRows.Count - 1
                drRow = drcSelectRows.Item(x)
                For y = 0 To anColumnPosn.Length - 1
                    ' CStr turns the cell into text, so each listed position must hold a column
                    ' name.
                    sColumn = CStr(drRow.Item(anColumnPosn(y))).Trim
                    '-- Check key columns
                    bAdd = False
                    For z As Integer = 0 To asColumnKey.Length - 1
                        ' A match marks the name as a key and keeps it out, since the keys were
                        ' already written first.
                        If String.Compare(sColumn, asColumnKey(z), True) = 0 Then
                            bAdd = True
                        End If
                    Next

                    If Not bAdd Then
                        sColumnList &= " [" & SQLFixup(sColumn) & "],"
                    End If
                Next
            Next

            '-- Discard the last comma
            sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub


    '***********************************************************************
    'Purpose: build table list for column selections in query based on 
    'the columns in the data structure and the column to be used for comparison
    '***********************************************************************
    Public Sub BuildSQLColumnListEx(ByVal colColumns As DataColumnCollection, ByVal asColumnKey() As String, _
         ByRef sColumnList As String)
        ' Produces the same shape as the DataRowCollection overload, but takes the candidate names
        ' from a table's DataColumns. Each column therefore appears at most once, and a table made
        ' only of key columns still yields the key list.
        Dim sNativeException As String = String.Empty
        Try


            '-- Add key columns first
            For x As Integer = 0 To asColumnKey.Length - 1
                sColumnList &= " [" & asColumnKey(x) & "],"
            Next

            '--------------------------------------------------------------------------
            'find the columns that need to selected, add selection table name.column name to columnlist
            '--------------------------------------------------------------------------
            For x As Integer = 0 To colColumns.Count - 1
                Dim dc As DataColumn = colColumns.Item(x)
                Dim bAdd As Boolean = False

                '-- Check key columns
                For y As Integer = 0 To asColumnKey.Length - 1
                    If String.Compare(dc.ColumnName, asColumnKey(y), True) = 0 Then
                        bAdd = True
                    End If
                Next

                If Not bAdd Then
                    sColumnList &= " [" & SQLFixup(dc.ColumnName) & "],"
                End If
            Next

            '-- Discard the last comma
            sColumnList = sColumnList.Substring(0, sColumnList.Length - 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub


    '***********************************************************************
    'Purpose: build the query string for simple select with warp calendar or filter condition and order 
    'condition.
    '***********************************************************************
    Public Function BuildOrderSelectQuery(ByVal asTables() As String, ByVal sColumnList As String, ByVal sFunKey As String, _
        ByVal sFilterCondition As String, ByVal sOrderCondition As String, ByRef sOrderStmt As String) As Boolean
        ' Chains the tables so that each one joins the table before it on the same key.
        ' {"A","B","C"} with key "ID" gives "A INNER JOIN B ON A.ID=B.ID INNER JOIN C ON
        ' B.ID=C.ID". An empty column list becomes *, and the conditions are inserted verbatim,
        ' with WHERE and ORDER BY added only when they are non-empty. An empty table array returns
        ' False and leaves sOrderStmt untouched.
        Dim sNativeException As String = String.Empty
        Try

            Dim x As Integer
            Dim sTemp As String = String.Empty

            If asTables.Length < 1 Then
                'don't process it if no table info passed in
                BuildOrderSelectQuery = False
                Exit Function
            End If

            '-- Get the table list
            sTemp = asTables(0)
            For x = 1 To asTables.Length - 1
                If asTables(x).Length > 0 Then
                    sTemp &= " INNER JOIN " & asTables(x) & " ON " & asTables(x - 1) & "." & _
                        sFunKey & "=" & asTables(x) & "." & sFunKey
                End If
            Next

            If sColumnList.Length = 0 Then
                sColumnList = " * "
            End If

            sOrderStmt = "SELECT " & sColumnList & " FROM " & sTemp

            If sFilterCondition.Length > 0 Then
                sOrderStmt &= " WHERE " & sFilterCondition
            End If

            If sOrderCondition.Length > 0 Then
                sOrderStmt &= " ORDER BY " & sOrderCondition
            End If

            BuildOrderSelectQuery = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Purpose: build the query string for simple select without warp calendar or filter condition 
    ' pass in the table name, column list and function key passed in
    '***********************************************************************
    Public Function BuildSelectQuery(ByVal asTables() As String, ByVal asTablesLeftJoin() As String, ByVal sColumnList As String, ByVal sFunKey As String, ByVal sFilterCond As String, ByRef sSQL As String) As Boolean
        ' Builds the same INNER JOIN chain as BuildOrderSelectQuery, then left-joins each entry of
        ' asTablesLeftJoin to the last table of asTables. {"A","B"} plus left {"C"} on "ID" gives
        ' "A INNER JOIN B ON A.ID=B.ID LEFT JOIN C ON B.ID=C.ID". asTablesLeftJoin may be Nothing,
        ' and an empty filter adds no WHERE. An empty asTables returns False and leaves sSQL
        ' unchanged.
        Dim sNativeException As String = String.Empty
        Try

            Dim x As Integer
            Dim sTemp As String = String.Empty


            If asTables.Length < 1 Then
                'don't process it if no table info passed in
                BuildSelectQuery = False
                Exit Function
            End If

            '-- Get the table list
            sTemp = asTables(0)
            For x = 1 To asTables.Length - 1
                If asTables(x).Length > 0 Then
                    sTemp &= " INNER JOIN " & asTables(x) & " ON " & asTables(x - 1) & "." & _
                        sFunKey & "=" & asTables(x) & "." & sFunKey
                End If
            Next

            If Not asTablesLeftJoin Is Nothing Then
                For x = 0 To asTablesLeftJoin.Length - 1
                    If asTablesLeftJoin(x).Length > 0 Then
                        ' Every LEFT JOIN hangs off the last inner-joined table, not off the
                        ' previous left-joined one.
                        sTemp &= " LEFT JOIN " & asTablesLeftJoin(x) & " ON " & asTables(asTables.Length - 1) & "." & _
                            sFunKey & "=" & asTablesLeftJoin(x) & "." & sFunKey
                    End If
                Next
            End If

            If sColumnList.Length = 0 Then
                sColumnList = " * "
            End If

            ' sFilterCond is passed ByVal, so adding the WHERE prefix changes only the local copy.
            If sFilterCond.Length > 0 Then
                sFilterCond = " WHERE " & sFilterCond
            End If

            sSQL = "SELECT " & sColumnList & " FROM " & sTemp & sFilterCond
            BuildSelectQuery = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: IsKeyColumn
    'Purpose: find out the column is in the key list or not
    '***********************************************************************
    Public Function IsKeyColumn(ByVal sColumnName As String, ByVal asKeyList() As String) As Boolean
        ' Searches the list in order with the case-sensitive String.CompareTo and stops at the
        ' first match; an empty list returns False. Unlike the column-list builders, "id" is not a
        ' key when the list holds "ID".
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer

            For x = 0 To asKeyList.Length - 1
                If sColumnName.CompareTo(asKeyList(x)) = 0 Then
                    IsKeyColumn = True
                    Exit Function
                End If
            Next
            'guess not in the key list
            IsKeyColumn = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Procedure: SetDBFieldDescription
    'Purpose: set the field description in database if didn't find the description field 
    'append,otherwise set the new value
    '***********************************************************************
    <CLSCompliant(False)> _
    Public Sub SetDBFieldDescription(ByVal fldField As dao.Field, ByVal sDescription As String)
        ' Overwrites the value of a property named description in any letter case when the field
        ' has one. Only when none exists does it create a text Description property and append it,
        ' so repeated calls update the value rather than add a second property.
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer
            Dim prTemp As dao.Property

            For x = 0 To fldField.Properties.Count - 1
                If LCase(fldField.Properties.Item(x).Name) = "description" Then
                    fldField.Properties.Item(x).Value = sDescription
                    Exit Sub
                End If
            Next
            prTemp = fldField.CreateProperty("Description", dao.DataTypeEnum.dbText, sDescription)
            fldField.Properties.Append(prTemp)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    '***********************************************************************
    'Function: DAOTableExists
    'Purpose: find out the table exists in DAO or not
    '***********************************************************************
    <CLSCompliant(False)> _
    Public Function DAOTableExists(ByVal oDB As dao.Database, ByVal sTable As String) As Boolean
        ' Scans every TableDef in order and compares names ignoring case, so "orders" finds
        ' "Orders".
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer
            For x = 0 To oDB.TableDefs.Count - 1
                If String.Compare(oDB.TableDefs.Item(x).Name, sTable, True) = 0 Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: DAOFieldExists
    'Purpose: find out the field exists in DAO table or not
    '***********************************************************************
    <CLSCompliant(False)> _
    Public Function DAOFieldExists(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sField As String) As Boolean
        ' Finds the table by name ignoring case, then defers to the TableDef overload. An unknown
        ' table gives False rather than an error.
        Dim sNativeException As String = String.Empty
        Try

            Dim x As Integer

            For x = 0 To oDB.TableDefs.Count - 1
                If StrComp(oDB.TableDefs.Item(x).Name, sTable, vbTextCompare) = 0 Then
                    Return DAOFieldExists(oDB.TableDefs.Item(x), sField)
                End If
            Next
            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    <CLSCompliant(False)> _
    Public Function DAOFieldExists(ByVal oTD As dao.TableDef, ByVal sField As String) As Boolean
        ' Scans the table's Fields collection; vbTextCompare makes "price" match "Price".
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer
            For x = 0 To oTD.Fields.Count - 1
                If StrComp(oTD.Fields.Item(x).Name, sField, vbTextCompare) = 0 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Procedure: DAOCreateField
    'Purpose: create field for the DAO based on the parameters passed in
    '***********************************************************************
    <CLSCompliant(False)> _
    Public Sub DAOCreateField(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sField As String, _
        ByVal nType As dao.DataTypeEnum, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)

        ' Replaces rather than adds: a field of the same name is deleted first, along with its
        ' data, and a new field of the given type is appended. A missing table makes the call do
        ' nothing. Deleting first means Append never meets a duplicate name.
        Dim sNativeException As String = String.Empty
        Try
            Dim tbTable As dao.TableDef
            Dim fldField As dao.Field

            If Not DAOTableExists(oDB, sTable) Then
                Exit Sub
            End If

            tbTable = oDB.TableDefs(sTable)
            If DAOFieldExists(oDB, sTable, sField) Then
                tbTable.Fields.Delete(sField)
            End If

            ' The default value is assigned as given with no date formatting; CreateDBField is the
            ' variant that converts date defaults.
            fldField = tbTable.CreateField(sField, nType)
            fldField.Required = bRequired
            fldField.DefaultValue = oDefaultValue
            tbTable.Fields.Append(fldField)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try

    End Sub

    <CLSCompliant(False)> _
    Public Sub CreateDBFieldText(ByVal tbTable As dao.TableDef, ByVal sName As String, _
     ByVal nSize As Integer, ByVal bRequired As Boolean, ByVal sDefaultValue As String)
        ' Appends a text field with an explicit size in characters. Unlike DAOCreateField, it
        ' neither checks for the table nor removes an existing field, so the name must be new to
        ' tbTable.
        Dim sNativeException As String = String.Empty
        Try

            Dim fldCurrent As dao.Field
            fldCurrent = tbTable.CreateField(sName, dao.DataTypeEnum.dbText)
            fldCurrent.Required = bRequired
            fldCurrent.Size = nSize
            fldCurrent.DefaultValue = sDefaultValue
            tbTable.Fields.Append(fldCurrent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try

    End Sub

    <CLSCompliant(False)> _
    Public Sub CreateDBField(ByVal tbTable As dao.TableDef, ByVal sName As String, _
        ByVal nType As dao.DataTypeEnum, ByVal bRequired As Boolean, ByVal oDefaultValue As Object)
        ' Appends a field of any type to a TableDef. That can be one that is not yet in the
        ' database, such as the one DAOCreateTable returns.
        Dim sNativeException As String = String.Empty
        Try
            Dim fldCurrent As dao.Field
            fldCurrent = tbTable.CreateField(sName, nType)
            fldCurrent.Required = bRequired
            ' Date defaults that IsDate accepts are rewritten as DateFormatToUS text, so the
            ' stored default does not depend on the regional date format; other values go in
            ' unchanged. And evaluates both sides, so IsDate runs for every type.
            If nType = dao.DataTypeEnum.dbDate And IsDate(oDefaultValue) Then
                fldCurrent.DefaultValue = DateFormatToUS(CDate(oDefaultValue))
            Else
                fldCurrent.DefaultValue = oDefaultValue
            End If
            tbTable.Fields.Append(fldCurrent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub


    '***********************************************************************
    'Procedure: CreateLinkedTable
    'Purpose: create the linked table to test connection
    '***********************************************************************
    <CLSCompliant(False)> _
    Public Sub DAOCreateLinkedTable(ByVal oDB As dao.Database, ByVal sLocalTable As String, ByVal sRemoteTable As String, _
        ByVal sDataBasePath As String)
        ' Drops any local table of the same name, linked or not. It then creates a TableDef whose
        ' Connect string ";DATABASE=<path>" points at another Jet database file and whose
        ' SourceTableName names the table there. Appending that TableDef to oDB creates the link.
        Dim sNativeException As String = String.Empty
        Try

            Dim tdTable As dao.TableDef

            If DAOTableExists(oDB, sLocalTable) Then
                oDB.TableDefs.Delete(sLocalTable)
            End If

            tdTable = oDB.CreateTableDef(sLocalTable)
            tdTable.Connect = ";DATABASE=" & sDataBasePath
            tdTable.SourceTableName = sRemoteTable
            oDB.TableDefs.Append(tdTable)
            tdTable = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub DAODeleteTable(ByVal oDB As dao.Database, ByVal sTable As String)
        Dim sNativeException As String = String.Empty
        Try


            ' The existence check makes the call do nothing for an absent table instead of raising
            ' an error.
            If DAOTableExists(oDB, sTable) Then
                oDB.TableDefs.Delete(sTable)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Function DAOCreateTable(ByVal oDB As dao.Database, ByVal sTableName As String) As dao.TableDef
        ' Drops an existing table of that name, data included, and returns a new TableDef that is
        ' not yet in oDB.TableDefs. The caller adds fields and appends it to create the table.
        Dim sNativeException As String = String.Empty
        Try

            If DAOTableExists(oDB, sTableName) Then
                oDB.TableDefs.Delete(sTableName)
            End If

            DAOCreateTable = oDB.CreateTableDef(sTableName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    <CLSCompliant(False)> _
    Public Sub DAOCopyField(ByVal rsDest As dao.Recordset, ByVal rsSource As dao.Recordset, ByVal sDestField As String, ByVal sSourceField As String)
        ' Copies one field value between recordsets that are already positioned, with rsDest in
        ' edit or add mode. Text is cut to the destination size when the source column is declared
        ' wider, so 30 characters going into a 20-character field keep the first 20. An empty or
        ' null text becomes a single space, and a null of any other type becomes 0.
        Dim sNativeException As String = String.Empty
        Try
            Dim sText As String

            If rsSource.Fields.Item(sSourceField).Type = dao.DataTypeEnum.dbText Then
                If rsSource.Fields.Item(sSourceField).Size > rsDest.Fields.Item(sDestField).Size Then
                    ' The inner ScreenForNull turns a null into "" before Left, so the cut never
                    ' sees DBNull.
                    sText = ScreenForNull(Left(CStr(ScreenForNull(rsSource.Fields.Item(sSourceField).Value, "")), rsDest.Fields.Item(sDestField).Size), "")
                Else
                    sText = ScreenForNull(rsSource.Fields.Item(sSourceField).Value, "")
                End If
                ' An empty text is written as one space rather than as a zero-length string.
                If sText = "" Then
                    sText = " "
                End If
                rsDest.Fields.Item(sDestField).Value = sText
            Else
                rsDest.Fields.Item(sDestField).Value = ScreenForNull(rsSource.Fields.Item(sSourceField).Value, 0)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try

    End Sub

    <CLSCompliant(False)> _
    Public Sub DAOCopyFields(ByVal rsSrc As dao.Recordset, ByVal rsDst As dao.Recordset)
        ' Copies every field of rsSrc into the field of the same name in rsDst, nulls included,
        ' without conversion or truncation. rsDst must have a matching field for each source field
        ' and be in edit or add mode, and calling Update is left to the caller.
        Dim sNativeException As String = String.Empty
        Dim fFieldSrc As dao.Field
        Try
            For Each fFieldSrc In rsSrc.Fields
                rsDst.Fields.Item(fFieldSrc.Name).Value = rsSrc.Fields.Item(fFieldSrc.Name).Value
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub DAOFieldAllowZero(ByVal ds As dao.Database, ByVal sTableName As String, ByVal sFieldName As String, ByVal bAllowZero As Boolean)
        Dim sNativeException As String = String.Empty
        Try

            ' Table and field are looked up by name, so an unknown name raises an error that goes
            ' to the filter.
            ds.TableDefs(sTableName).Fields(sFieldName).AllowZeroLength = bAllowZero

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    '************************************************************
    'Procedure: CreatePrimaryKey
    'Parameters:  db as current database reference in Current Project
    '                      sTableName as newly created table name
    '                      asPrimaryKey as Field Array for Key Fields
    '
    'Purpose:   Create a primary key for SQL Server Update purposes
    '************************************************************
    <CLSCompliant(False)> _
    Public Sub CreatePrimaryKey(ByRef db As dao.Database, ByVal sTableName As String, ByRef asFields() As String)
        ' Builds one ALTER TABLE statement that makes the listed fields the primary key, and runs
        ' it on db. Fields {"A","B"} on table T give "Alter Table T Add Primary Key ([A], [B])
        ' PrimaryKey". The loop stops one short of the end so the last field carries no comma. A
        ' single field skips the loop, at least one field is required, and the table name is
        ' inserted without brackets.
        Dim sNativeException As String = String.Empty
        Try
            Dim x As Integer
            Dim sSQLKey As String

            sSQLKey = "Alter Table " & sTableName & " Add Primary Key ("

            For x = 0 To asFields.Length - 2
                sSQLKey = sSQLKey & "[" & asFields(x) & "], "
            Next

            sSQLKey = sSQLKey & "[" & asFields(asFields.Length - 1) & "]) PrimaryKey"

            db.Execute(sSQLKey)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub
    '***********************************************************************
    'Function: ScreenForNull
    'Parameters: ByVal rsField as Field object
    'Purpose: return back the field value if nothing found than return the empty string
    '***********************************************************************
    Public Function StringScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal sDefaultValue As String) As String
        ' Returns the default for a database null, and otherwise reads the column with GetString,
        ' which expects text and does not convert numbers or dates.
        Dim sNativeException As String = String.Empty
        Try
            If rd.IsDBNull(nOrdinal) Then
                Return sDefaultValue
            End If
            Return rd.GetString(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    '***********************************************************************
    'Function: ScreenForNull
    'Parameters: ByVal rsField as Field object
    'Purpose: return back the field value if nothing found than return the empty string
    '***********************************************************************
    Public Function StringScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal sDefaultValue As String) As String
        Dim sNativeException As String = String.Empty
        Try
            ' GetOrdinal resolves the name, falling back to a case-insensitive match, and raises
            ' an error for a name the reader does not have.
            Return StringScreenForNull(rd, rd.GetOrdinal(sField), sDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DateScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal dDefaultValue As Date) As Date
        Dim sNativeException As String = String.Empty
        Try
            ' GetDateTime expects a date column; a null gives the default.
            If rd.IsDBNull(nOrdinal) Then
                Return dDefaultValue
            End If
            Return rd.GetDateTime(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DateScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal dDefaultValue As Date) As Date
        Dim sNativeException As String = String.Empty
        Try
            Return DateScreenForNull(rd, rd.GetOrdinal(sField), dDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function Int32ScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Integer) As Integer
        Dim sNativeException As String = String.Empty
        Try
            ' GetInt32 expects a 32-bit integer column and does not convert 16-bit or
            ' floating-point values.
            If rd.IsDBNull(nOrdinal) Then
                Return nDefaultValue
            End If
            Return rd.GetInt32(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function Int32ScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Integer) As Integer
        Dim sNativeException As String = String.Empty
        Try
            Return Int32ScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function Int16ScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Int16) As Int16
        Dim sNativeException As String = String.Empty
        Try
            ' GetInt16 expects a 16-bit integer column; a null gives the default.
            If rd.IsDBNull(nOrdinal) Then
                Return nDefaultValue
            End If
            Return rd.GetInt16(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function Int16ScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Int16) As Int16
        Dim sNativeException As String = String.Empty
        Try
            Return Int16ScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DoubleScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Double) As Double
        Dim sNativeException As String = String.Empty
        Try
            ' GetDouble expects a double-precision column and does not convert other numeric
            ' types.
            If rd.IsDBNull(nOrdinal) Then
                Return nDefaultValue
            End If
            Return rd.GetDouble(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DoubleScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Double) As Double
        Dim sNativeException As String = String.Empty
        Try
            Return DoubleScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    ''' <summary>
    ''' The same screens for the readers CADOConnection returns from any provider (SQLite under
    ''' Mono); a reader of OLE DB keeps taking the overloads above.
    ''' </summary>
    Public Function StringScreenForNull(ByVal rd As Common.DbDataReader, ByVal nOrdinal As Integer, ByVal sDefaultValue As String) As String
        ' Has no error handler, so exceptions from IsDBNull or GetString go straight to the
        ' caller, as in every DbDataReader overload here.
        If rd.IsDBNull(nOrdinal) Then Return sDefaultValue
        Return rd.GetString(nOrdinal)
    End Function

    Public Function DateScreenForNull(ByVal rd As Common.DbDataReader, ByVal nOrdinal As Integer, ByVal dDefaultValue As Date) As Date
        If rd.IsDBNull(nOrdinal) Then Return dDefaultValue
        Return rd.GetDateTime(nOrdinal)
    End Function

    Public Function DateScreenForNull(ByVal rd As Common.DbDataReader, ByVal sField As String, ByVal dDefaultValue As Date) As Date
        Return DateScreenForNull(rd, rd.GetOrdinal(sField), dDefaultValue)
    End Function

    ''' <summary>
    ''' The default is an Integer so that a literal default (0, -5) picks this overload rather than
    ''' the OLE DB one.
    ''' </summary>
    Public Function Int16ScreenForNull(ByVal rd As Common.DbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Integer) As Int16
        ' The default is converted only when the value is null, and CShort raises an
        ' OverflowException for a default outside -32,768 to 32,767.
        If rd.IsDBNull(nOrdinal) Then Return CShort(nDefaultValue)
        Return rd.GetInt16(nOrdinal)
    End Function

    Public Function Int16ScreenForNull(ByVal rd As Common.DbDataReader, ByVal sField As String, ByVal nDefaultValue As Integer) As Int16
        Return Int16ScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
    End Function

    Public Function DoubleScreenForNull(ByVal rd As Common.DbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Double) As Double
        If rd.IsDBNull(nOrdinal) Then Return nDefaultValue
        Return rd.GetDouble(nOrdinal)
    End Function

    Public Function SingleScreenForNull(ByVal rd As OleDbDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Single) As Single
        Dim sNativeException As String = String.Empty
        Try
            ' GetFloat expects a single-precision column; a null gives the default.
            If rd.IsDBNull(nOrdinal) Then
                Return nDefaultValue
            End If
            Return rd.GetFloat(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function SingleScreenForNull(ByVal rd As OleDbDataReader, ByVal sField As String, ByVal nDefaultValue As Single) As Single
        Dim sNativeException As String = String.Empty
        Try
            Return SingleScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DecimalScreenForNull(ByVal rd As SqlClient.SqlDataReader, ByVal nOrdinal As Integer, ByVal nDefaultValue As Decimal) As Decimal
        Dim sNativeException As String = String.Empty
        Try
            ' Takes only a SQL Server reader; GetDecimal expects a decimal-compatible column, and
            ' a null gives the default.
            If rd.IsDBNull(nOrdinal) Then
                Return nDefaultValue
            End If
            Return rd.GetDecimal(nOrdinal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Function DecimalScreenForNull(ByVal rd As SqlClient.SqlDataReader, ByVal sField As String, ByVal nDefaultValue As Decimal) As Decimal
        Dim sNativeException As String = String.Empty
        Try
            Return DecimalScreenForNull(rd, rd.GetOrdinal(sField), nDefaultValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function


    Public Function GetVersionNumber(ByVal db As dao.Database) As String
        Dim sNativeException As String = String.Empty
        Try

            ' Opens the table named Version and reads Number from the record the new recordset is
            ' positioned on. The Finally closes the recordset even though the Return happens
            ' inside the Try. A null Number gives an empty string, and a table with no record
            ' makes the field read fail.
            Dim rsVersion As dao.Recordset = db.OpenRecordset("Version")
            Try
                Return ScreenForNull(rsVersion.Fields.Item("Number").Value, "")
            Finally
                rsVersion.Close()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

    Public Sub SetVersionNumber(ByVal db As dao.Database, ByVal sVersion As String)
        Dim sNativeException As String = String.Empty
        Try

            Dim rsVersion As dao.Recordset = db.OpenRecordset("Version")
            Try
                ' Edit followed by Update rewrites Number on the record the recordset opens on;
                ' nothing here adds a record to an empty table.
                rsVersion.Edit()
                rsVersion.Fields.Item("Number").Value = sVersion
                rsVersion.Update(dao.UpdateTypeEnum.dbUpdateRegular)
            Finally
                rsVersion.Close()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Sub

    Public Function GetContentNumber(ByVal db As dao.Database) As Integer
        Dim sNativeException As String = String.Empty
        Try

            ' A Version table without a Content column reports 0, as does a null Content, so such
            ' files read as content 0 without an error.
            If DAOFieldExists(db, "Version", "Content") Then
                Dim rsVersion As dao.Recordset = db.OpenRecordset("Version")
                Try
                    ' ScreenForNull returns an Object, which Option Strict Off converts to the
                    ' Integer result.
                    Return ScreenForNull(rsVersion.Fields.Item("Content").Value, 0)
                Finally
                    rsVersion.Close()
                End Try
            Else
                Return 0
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException)
        End Try
    End Function

End Module
