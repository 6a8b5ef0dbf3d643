' Gathers shared helpers for the rest of the program. It wraps the error module so callers can
' initialise, query, reset and test error handling. It holds data-source constants and the DAO
' engine, result databases and condition managers, which are exposed through read-only accessor
' functions. It converts between two-letter country codes and names using a table that is rebuilt
' on every lookup. It also splits bar records into parallel price arrays and joins them back,
' binary-searches bars by date, converts times to Eastern time and offers typed IIf overloads.
' Every public routine shares one shape: its body sits in a Try whose Catch runs only when
' modOTError.FilterNativeException accepts the exception, so an accepted exception is logged,
' swallowed, and the routine returns its type's default value.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports dao
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Web
Imports C1.Win.C1Chart

Public Module modUtility

#Region " Member variables "

    'initialize the error handling code
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        ' sError starts empty and goes to FilterNativeException together with the pointers of the
        ' exception in flight. It is the text appended under the native-info heading when the
        ' handler logs. Every routine below repeats this pattern.
        Dim sError As String = String.Empty

        Try

            ' The synch object is created only on the first call. Later calls to InitError keep
            ' the existing instance and only redo the error and tracing setup below.
            If gfrmThreadSynch Is Nothing Then
                gfrmThreadSynch = New OSUtility.frmThreadSynch
                ' The handle value is never used after this line. The read is kept only for what
                ' getting Handle does on the calling thread, so removing or moving it changes when
                ' that happens.
                Dim hdlMe As IntPtr = gfrmThreadSynch.Handle
            End If

            ' The error module is initialised before the tracing objects are built. A failure
            ' while creating them therefore reaches the LogError call in the handler after
            ' modOTError has been set up with this path and log file name.
            modOTError.InitError(sPath, sLogFileName)

            ' Each call to InitError replaces both tracing objects with fresh instances. The
            ' earlier instances are simply dropped here, with no further calls made on them.
            goRTTracing = New CTracing
            ' The real-time and options-data tracing objects differ only in their two labels and
            ' in the text file each gets. Both files sit directly under modAppUtils.AppPath.
            goRTTracing.InitializeTracing("RealTimeTracing", "Real Time Tracing", modAppUtils.AppPath & "\RealTimeTracing.txt")

            goOptionsDataTracing = New CTracing
            goOptionsDataTracing.InitializeTracing("OptionsDataTracing", "Options Data Tracing", modAppUtils.AppPath & "\OptionsDataTracing.txt")

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            ' Reached only when the filter in the Catch clause returned True. The filter runs
            ' before the stack unwinds, so Marshal.GetExceptionPointers still refers to the
            ' exception in flight. When the filter returns False, this handler does not catch the
            ' exception and it continues to the caller. Err.Number and Err.Description hold the
            ' values VB sets from the caught exception.
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub

    'check if an error has occurred
    Public Function ErrorOccurred() As Boolean
        Dim sError As String = String.Empty

        Try

            ' If the filter accepts an exception raised while reading the flag, the function
            ' returns False. That is the same answer as when no error has been recorded, so
            ' callers cannot tell the two cases apart from the result.
            ErrorOccurred = modOTError.ErrorOccurred

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    'reset the error
    Public Sub ResetError()
        Dim sError As String = String.Empty

        Try

            ' Delegates directly to the error module. Any error state that ErrorOccurred reports
            ' afterwards comes from modOTError alone.
            modOTError.ResetError()

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub


    'test error handling
    <MethodImplAttribute(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' NoInlining and NoOptimization keep this routine as its own frame in the stack trace that
        ' LogError records. The raised number is -1 when bErrorHasBeenSolved is True and -2 when
        ' it is False. IIf returns an Object here, which Option Strict Off lets Err.Raise take as
        ' the number. Either way the error travels the same filter-and-log path as a real failure.
        Dim sError As String = String.Empty

        Try

            'raise an error
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub


    'add an exception of a specific type that needs to be filtered
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sError As String = String.Empty

        Try

            ' The one-argument overload registers the exception type name alone. The overload
            ' below also passes an error number; both hand their arguments unchanged to the
            ' matching modOTError overload.
            modOTError.AddFilterException(sExceptionTypeName)

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub

    'add an exception of a specific type that needs to be filtered
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sError As String = String.Empty

        Try

            ' Same delegation as above, with the error number added. What the number restricts is
            ' decided inside modOTError.
            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' The three list IDs are strings, not numbers. Comparisons against them must therefore be
    ''' string comparisons, so "0" matches but 0 converted elsewhere may not.
    ''' </summary>
    Public Const STATIC_SYMBOLS_LIST_ID As String = "0"
    Public Const ALL_ANALYZED_LIST_ID As String = "1"
    Public Const POSITIONS_LIST_ID As String = "2"

    ''' <summary>
    ''' A COM ProgID string, kept as a constant so every place that names this COM class uses the
    ''' same spelling.
    ''' </summary>
    Public Const PROGID_AIQDOCUMENT As String = "aiqsdk.document"

    ''' <summary>
    ''' Each data source here has three constants: a numeric ID, a display name and a single-letter
    ''' format code. The two formats declared last have only a format code, with no ID or name.
    ''' </summary>
    Public Const OMNI_DATA_ID As Integer = 1010
    Public Const OMNI_DATA As String = "OMNIDATA"
    Public Const OMNI_DATA_FORMAT As String = "B"

    Public Const WORDEN_DATA_ID As Integer = 1001
    Public Const WORDEN_DATA As String = "TC2000 V4"
    Public Const WORDEN_DATA_FORMAT As String = "W"

    Public Const AIQ_DATA_ID As Integer = 1002
    Public Const AIQ_DATA As String = "AIQ 32"
    Public Const AIQ_DATA_FORMAT As String = "A"

    Public Const CSV_DATA_ID As Integer = 1003
    Public Const CSV_DATA As String = "CSV"
    Public Const CSV_DATA_FORMAT As String = "V"

    Public Const METASTOCK_DATA_FORMAT As String = "M"

    Public Const CSI_DATA_FORMAT As String = "C"

    ''' <summary>
    ''' A fixed floor date value for callers to share. It is written as a #...# literal because a
    ''' Const of type DateTime must be a literal.
    ''' </summary>
    Public Const MIN_DATE As DateTime = #1/1/1900#

    ''' <summary>
    ''' The DAO engine, the two result databases and the two condition managers come as a plain set
    ''' and a DSS-suffixed set. Each accessor below returns its field exactly as stored, so it
    ''' returns Nothing until the field has been assigned.
    ''' </summary>
    Friend moDBEngine As DBEngine
    Friend moDBResults As Database
    Friend moDBResultsDSS As Database
    Friend moConditionsMgr As CConditionManager
    Friend moConditionsMgrDSS As CConditionManager

    ''' <summary>
    ''' Keyed case-insensitively under the current culture, so "abc" and "ABC" name the same entry,
    ''' and a second Add with either spelling throws. It is created when the module is first used
    ''' and shared by everything that reads it.
    ''' </summary>
    Friend gcolDownloadFailures As New Dictionary(Of String, DateTime)(StringComparer.CurrentCultureIgnoreCase)

#End Region

#Region " Methods/Properties "

    ''' <summary>
    ''' Returns moDBEngine without creating or opening anything. A caller that needs an engine must
    ''' check for Nothing. The four accessors that follow use the same pattern for their own fields.
    ''' </summary>
    <CLSCompliant(False)> Public Function goDBEngine() As DBEngine
        Dim sError As String = String.Empty

        Try

            goDBEngine = moDBEngine

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Returns moDBResults as stored. This is the plain result database, not the DSS one returned
    ''' by goDBResultsDSS.
    ''' </summary>
    <CLSCompliant(False)> Public Function goDBResults() As Database
        Dim sError As String = String.Empty

        Try

            goDBResults = moDBResults

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Returns moConditionsMgr as stored. It pairs with goDBResults, just as the DSS manager pairs
    ''' with the DSS database.
    ''' </summary>
    <CLSCompliant(False)> Public Function goConditionsMgr() As CConditionManager
        Dim sError As String = String.Empty

        Try

            goConditionsMgr = moConditionsMgr

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Returns moDBResultsDSS as stored. It is Nothing until that field has been set.
    ''' </summary>
    <CLSCompliant(False)> Public Function goDBResultsDSS() As Database
        Dim sError As String = String.Empty

        Try

            goDBResultsDSS = moDBResultsDSS

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Returns moConditionsMgrDSS as stored, with the same Nothing rule as the other accessors.
    ''' </summary>
    <CLSCompliant(False)> Public Function goConditionsMgrDSS() As CConditionManager
        Dim sError As String = String.Empty

        Try

            goConditionsMgrDSS = moConditionsMgrDSS

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Maps a two-letter code to its name in the table, ignoring case, so "de" and "DE" both return
    ''' the GERMANY entry. A well-formed but unknown code such as "XQ" drops to a recursive call
    ''' with "ZZ". That call finds the "ZZ" row, ends after one level and returns the result of
    ''' TL("other"). NoInlining and NoOptimization keep this routine as a separate frame in logged
    ''' stack traces.
    ''' </summary>
    <MethodImplAttribute(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> Public Function ConvertISOCountryCodeToName(ByVal sCountryCode As String) As String
        Dim lIndex As Integer
        Dim asCountryCodes() As String
        Dim asCountries() As String
        Dim sError As String = String.Empty

        Try

            ' The length is tested on the trimmed value, and the lookup below also uses the
            ' trimmed one, so " US" passes this check and matches "US".
            If Len(Trim(sCountryCode)) <> 2 Then
                ' The return value is set before raising. When the filter accepts the raised
                ' error, the caller gets its input back unchanged, including any spaces. Nothing
                ' as input trims to an empty string of length 0, fails this check, and Nothing is
                ' returned.
                ConvertISOCountryCodeToName = sCountryCode
                Err.Raise(-1, "modUtility.ConvertISOCountryCode", TL("Invalid country code: %1", sCountryCode))
                Exit Function
            End If

            'fill country code arrays
            For lIndex = 0 To FillCountryCodeArrays(asCountryCodes, asCountries) - 1

                ' The For upper bound is evaluated once, so the table is built a single time per
                ' call. Every call to this function rebuilds it, including every TL lookup. The
                ' input is trimmed again here and CompareMethod.Text ignores case, so " gb " finds
                ' "GB".
                If StrComp(Trim(sCountryCode), asCountryCodes(lIndex), CompareMethod.Text) = 0 Then
                    ' Stops at the first row whose code matches. The name returned for a
                    ' TL-wrapped row is whatever TL produced while the table was being built.
                    ConvertISOCountryCodeToName = asCountries(lIndex)
                    Exit Function
                End If

            Next lIndex

            'somehow we didn't find it, return the 'other' country
            ConvertISOCountryCodeToName = ConvertISOCountryCodeToName("ZZ")

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try


    End Function

    ''' <summary>
    ''' The reverse lookup from a name to its code, ignoring case. The input is not trimmed, so
    ''' "brazil" gives "BR" while " BRAZIL" falls through to "ZZ". Rows whose names went through TL
    ''' match only the text TL produced. The same holds for the result of TL("Any"), which maps to
    ''' "??".
    ''' </summary>
    Public Function ConvertCountryToISOCountryCode(ByVal sCountry As String) As String
        Dim lIndex As Integer
        Dim asCountryCodes() As String
        Dim asCountries() As String
        Dim sError As String = String.Empty

        Try

            'fill country code arrays
            For lIndex = 0 To FillCountryCodeArrays(asCountryCodes, asCountries) - 1

                ' StrComp with CompareMethod.Text compares the whole strings, so a partial name
                ' such as "KOREA" matches neither Korea row and ends as "ZZ".
                If StrComp(sCountry, asCountries(lIndex), CompareMethod.Text) = 0 Then
                    ConvertCountryToISOCountryCode = asCountryCodes(lIndex)
                    Exit Function
                End If

            Next lIndex

            'somehow we didn't find it, return the 'other' country
            ConvertCountryToISOCountryCode = "ZZ"

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Builds two parallel arrays in which the same index holds a code and its name. It returns the
    ''' entry count, 242, and leaves both arrays trimmed to exactly that many elements, which the
    ''' callers' loops rely on. Both arrays are first allocated with 301 slots, so the table must
    ''' stay within 301 rows. There is no Try here, so an exception from TL or from an index out of
    ''' range passes to the handler of the calling converter.
    ''' </summary>
    Private Function FillCountryCodeArrays(ByRef asCountryCode() As String, ByRef asCountry() As String) As Integer
        ' lIndex starts at the Integer default of 0 and always points at the next free slot. After
        ' the last row it equals the number of rows written.
        Dim lIndex As Integer

        ' Because both parameters are ByRef, any arrays the caller passed in are replaced, not
        ' filled.
        ReDim asCountryCode(0 To 300)
        ReDim asCountry(0 To 300)

        ' The lookups scan from the first row and stop at the first match. If a code or name ever
        ' appeared twice, the earlier row would win in each direction.
        asCountryCode(lIndex) = "AF" : asCountry(lIndex) = "AFGHANISTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AL" : asCountry(lIndex) = "ALBANIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DZ" : asCountry(lIndex) = "ALGERIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AS" : asCountry(lIndex) = "AMERICAN SAMOA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AD" : asCountry(lIndex) = "ANDORRA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AO" : asCountry(lIndex) = "ANGOLA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AI" : asCountry(lIndex) = "ANGUILLA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AQ" : asCountry(lIndex) = "ANTARCTICA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AG" : asCountry(lIndex) = "ANTIGUA AND BARBUDA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AR" : asCountry(lIndex) = "ARGENTINA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AM" : asCountry(lIndex) = "ARMENIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AW" : asCountry(lIndex) = "ARUBA"
        lIndex = lIndex + 1
        ' Rows wrapped in TL store the result of TL, not the literal text. Name lookups for those
        ' rows must therefore use the text TL returns, while rows holding plain literals always
        ' compare against the English text shown.
        asCountryCode(lIndex) = "AU" : asCountry(lIndex) = TL("AUSTRALIA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AT" : asCountry(lIndex) = TL("AUSTRIA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AZ" : asCountry(lIndex) = "AZERBAIJAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BS" : asCountry(lIndex) = "BAHAMAS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BH" : asCountry(lIndex) = "BAHRAIN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BD" : asCountry(lIndex) = "BANGLADESH"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BB" : asCountry(lIndex) = "BARBADOS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BY" : asCountry(lIndex) = "BELARUS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BE" : asCountry(lIndex) = TL("BELGIUM")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BZ" : asCountry(lIndex) = "BELIZE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BJ" : asCountry(lIndex) = "BENIN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BM" : asCountry(lIndex) = "BERMUDA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BT" : asCountry(lIndex) = "BHUTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BO" : asCountry(lIndex) = "BOLIVIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BA" : asCountry(lIndex) = "BOSNIA AND HERZEGOWINA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BW" : asCountry(lIndex) = "BOTSWANA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BV" : asCountry(lIndex) = "BOUVET ISLAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BR" : asCountry(lIndex) = "BRAZIL"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IO" : asCountry(lIndex) = "BRITISH INDIAN OCEAN TERRITORY"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BN" : asCountry(lIndex) = "BRUNEI DARUSSALAM"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BG" : asCountry(lIndex) = "BULGARIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BF" : asCountry(lIndex) = "BURKINA FASO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "BI" : asCountry(lIndex) = "BURUNDI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KH" : asCountry(lIndex) = "CAMBODIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CM" : asCountry(lIndex) = "CAMEROON"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CA" : asCountry(lIndex) = TL("CANADA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CV" : asCountry(lIndex) = "CAPE VERDE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KY" : asCountry(lIndex) = "CAYMAN ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CF" : asCountry(lIndex) = "CENTRAL AFRICAN REPUBLIC"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TD" : asCountry(lIndex) = "CHAD"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CL" : asCountry(lIndex) = "CHILE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CN" : asCountry(lIndex) = TL("CHINA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CX" : asCountry(lIndex) = "CHRISTMAS ISLAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CC" : asCountry(lIndex) = "COCOS (KEELING) ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CO" : asCountry(lIndex) = "COLOMBIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KM" : asCountry(lIndex) = "COMOROS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CG" : asCountry(lIndex) = "CONGO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CD" : asCountry(lIndex) = "CONGO, THE DEMOCRATIC REPUBLIC OF THE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CK" : asCountry(lIndex) = "COOK ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CR" : asCountry(lIndex) = "COSTA RICA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CI" : asCountry(lIndex) = "COTE D'IVOIRE"
        lIndex = lIndex + 1
        ' Names are not all upper case and some carry parenthesised notes. Case never matters to
        ' the lookups, but the rest of the spelling, including the parentheses, must match exactly
        ' for ConvertCountryToISOCountryCode.
        asCountryCode(lIndex) = "HR" : asCountry(lIndex) = "CROATIA (local name: Hrvatska)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CU" : asCountry(lIndex) = "CUBA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CY" : asCountry(lIndex) = "CYPRUS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CZ" : asCountry(lIndex) = "CZECH REPUBLIC"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DK" : asCountry(lIndex) = TL("DENMARK")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DJ" : asCountry(lIndex) = "DJIBOUTI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DM" : asCountry(lIndex) = "DOMINICA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DO" : asCountry(lIndex) = "DOMINICAN REPUBLIC"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TP" : asCountry(lIndex) = "EAST TIMOR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "EC" : asCountry(lIndex) = "ECUADOR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "EG" : asCountry(lIndex) = "EGYPT"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SV" : asCountry(lIndex) = "EL SALVADOR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GQ" : asCountry(lIndex) = "EQUATORIAL GUINEA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ER" : asCountry(lIndex) = "ERITREA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "EE" : asCountry(lIndex) = "ESTONIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ET" : asCountry(lIndex) = "ETHIOPIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FK" : asCountry(lIndex) = "FALKLAND ISLANDS (MALVINAS)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FO" : asCountry(lIndex) = "FAROE ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FJ" : asCountry(lIndex) = "FIJI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FI" : asCountry(lIndex) = TL("FINLAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FR" : asCountry(lIndex) = TL("FRANCE")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FX" : asCountry(lIndex) = "FRANCE, METROPOLITAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GF" : asCountry(lIndex) = "FRENCH GUIANA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PF" : asCountry(lIndex) = "FRENCH POLYNESIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TF" : asCountry(lIndex) = "FRENCH SOUTHERN TERRITORIES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GA" : asCountry(lIndex) = "GABON"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GM" : asCountry(lIndex) = "GAMBIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GE" : asCountry(lIndex) = "GEORGIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "DE" : asCountry(lIndex) = TL("GERMANY")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GH" : asCountry(lIndex) = "GHANA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GI" : asCountry(lIndex) = "GIBRALTAR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GR" : asCountry(lIndex) = TL("GREECE")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GL" : asCountry(lIndex) = TL("GREENLAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GD" : asCountry(lIndex) = TL("GRENADA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GP" : asCountry(lIndex) = "GUADELOUPE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GU" : asCountry(lIndex) = "GUAM"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GT" : asCountry(lIndex) = "GUATEMALA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GN" : asCountry(lIndex) = "GUINEA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GW" : asCountry(lIndex) = "GUINEA-BISSAU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GY" : asCountry(lIndex) = "GUYANA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "HT" : asCountry(lIndex) = "HAITI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "HM" : asCountry(lIndex) = "HEARD AND MC DONALD ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VA" : asCountry(lIndex) = "HOLY SEE (VATICAN CITY STATE)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "HN" : asCountry(lIndex) = "HONDURAS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "HK" : asCountry(lIndex) = TL("HONG KONG")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "HU" : asCountry(lIndex) = TL("HUNGARY")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IS" : asCountry(lIndex) = TL("ICELAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IN" : asCountry(lIndex) = "INDIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ID" : asCountry(lIndex) = "INDONESIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IR" : asCountry(lIndex) = "IRAN (ISLAMIC REPUBLIC OF)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IQ" : asCountry(lIndex) = "IRAQ"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IE" : asCountry(lIndex) = TL("IRELAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IL" : asCountry(lIndex) = TL("ISRAEL")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "IT" : asCountry(lIndex) = TL("ITALY")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "JM" : asCountry(lIndex) = "JAMAICA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "JP" : asCountry(lIndex) = TL("JAPAN")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "JO" : asCountry(lIndex) = "JORDAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KZ" : asCountry(lIndex) = "KAZAKHSTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KE" : asCountry(lIndex) = "KENYA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KI" : asCountry(lIndex) = "KIRIBATI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KP" : asCountry(lIndex) = "KOREA, DEMOCRATIC PEOPLE'S REPUBLIC OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KR" : asCountry(lIndex) = "KOREA, REPUBLIC OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KW" : asCountry(lIndex) = TL("KUWAIT")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KG" : asCountry(lIndex) = "KYRGYZSTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LA" : asCountry(lIndex) = "LAO PEOPLE'S DEMOCRATIC REPUBLIC"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LV" : asCountry(lIndex) = "LATVIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LB" : asCountry(lIndex) = "LEBANON"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LS" : asCountry(lIndex) = "LESOTHO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LR" : asCountry(lIndex) = "LIBERIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LY" : asCountry(lIndex) = "LIBYAN ARAB JAMAHIRIYA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LI" : asCountry(lIndex) = TL("LIECHTENSTEIN")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LT" : asCountry(lIndex) = "LITHUANIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LU" : asCountry(lIndex) = TL("LUXEMBOURG")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MO" : asCountry(lIndex) = "MACAU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MK" : asCountry(lIndex) = "MACEDONIA, THE FORMER YUGOSLAV REPUBLIC OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MG" : asCountry(lIndex) = "MADAGASCAR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MW" : asCountry(lIndex) = "MALAWI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MY" : asCountry(lIndex) = "MALAYSIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MV" : asCountry(lIndex) = "MALDIVES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ML" : asCountry(lIndex) = "MALI"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MT" : asCountry(lIndex) = "MALTA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MH" : asCountry(lIndex) = "MARSHALL ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MQ" : asCountry(lIndex) = "MARTINIQUE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MR" : asCountry(lIndex) = "MAURITANIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MU" : asCountry(lIndex) = "MAURITIUS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "YT" : asCountry(lIndex) = "MAYOTTE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MX" : asCountry(lIndex) = TL("MEXICO")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "FM" : asCountry(lIndex) = "MICRONESIA, FEDERATED STATES OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MD" : asCountry(lIndex) = "MOLDOVA, REPUBLIC OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MC" : asCountry(lIndex) = "MONACO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MN" : asCountry(lIndex) = "MONGOLIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MS" : asCountry(lIndex) = "MONTSERRAT"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MA" : asCountry(lIndex) = "MOROCCO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MZ" : asCountry(lIndex) = "MOZAMBIQUE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MM" : asCountry(lIndex) = "MYANMAR"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NA" : asCountry(lIndex) = "NAMIBIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NR" : asCountry(lIndex) = "NAURU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NP" : asCountry(lIndex) = "NEPAL"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NL" : asCountry(lIndex) = TL("NETHERLANDS")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AN" : asCountry(lIndex) = "NETHERLANDS ANTILLES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NC" : asCountry(lIndex) = "NEW CALEDONIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NZ" : asCountry(lIndex) = TL("NEW ZEALAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NI" : asCountry(lIndex) = "NICARAGUA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NE" : asCountry(lIndex) = "NIGER"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NG" : asCountry(lIndex) = "NIGERIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NU" : asCountry(lIndex) = "NIUE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NF" : asCountry(lIndex) = "NORFOLK ISLAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "MP" : asCountry(lIndex) = "NORTHERN MARIANA ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "NO" : asCountry(lIndex) = TL("NORWAY")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "OM" : asCountry(lIndex) = "OMAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PK" : asCountry(lIndex) = "PAKISTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PW" : asCountry(lIndex) = "PALAU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PS" : asCountry(lIndex) = "PALESTINIAN TERRITORY, OCCUPIED"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PA" : asCountry(lIndex) = "PANAMA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PG" : asCountry(lIndex) = "PAPUA NEW GUINEA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PY" : asCountry(lIndex) = "PARAGUAY"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PE" : asCountry(lIndex) = "PERU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PH" : asCountry(lIndex) = "PHILIPPINES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PN" : asCountry(lIndex) = "PITCAIRN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PL" : asCountry(lIndex) = "POLAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PT" : asCountry(lIndex) = TL("PORTUGAL")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PR" : asCountry(lIndex) = "PUERTO RICO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "QA" : asCountry(lIndex) = TL("QATAR")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "RE" : asCountry(lIndex) = "REUNION"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "RO" : asCountry(lIndex) = TL("ROMANIA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "RU" : asCountry(lIndex) = TL("RUSSIAN FEDERATION")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "RW" : asCountry(lIndex) = "RWANDA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "KN" : asCountry(lIndex) = "SAINT KITTS AND NEVIS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LC" : asCountry(lIndex) = "SAINT LUCIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VC" : asCountry(lIndex) = "SAINT VINCENT AND THE GRENADINES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "WS" : asCountry(lIndex) = "SAMOA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SM" : asCountry(lIndex) = "SAN MARINO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ST" : asCountry(lIndex) = "SAO TOME AND PRINCIPE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SA" : asCountry(lIndex) = TL("SAUDI ARABIA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SN" : asCountry(lIndex) = "SENEGAL"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SC" : asCountry(lIndex) = "SEYCHELLES"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SL" : asCountry(lIndex) = "SIERRA LEONE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SG" : asCountry(lIndex) = TL("SINGAPORE")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SK" : asCountry(lIndex) = "SLOVAKIA (Slovak Republic)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SI" : asCountry(lIndex) = "SLOVENIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SB" : asCountry(lIndex) = "SOLOMON ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SO" : asCountry(lIndex) = "SOMALIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ZA" : asCountry(lIndex) = TL("SOUTH AFRICA")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GS" : asCountry(lIndex) = "SOUTH GEORGIA AND THE SOUTH SANDWICH ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ES" : asCountry(lIndex) = TL("SPAIN")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "LK" : asCountry(lIndex) = "SRI LANKA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SH" : asCountry(lIndex) = "ST. HELENA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "PM" : asCountry(lIndex) = "ST. PIERRE AND MIQUELON"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SD" : asCountry(lIndex) = "SUDAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SR" : asCountry(lIndex) = "SURINAME"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SJ" : asCountry(lIndex) = "SVALBARD AND JAN MAYEN ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SZ" : asCountry(lIndex) = "SWAZILAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SE" : asCountry(lIndex) = TL("SWEDEN")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "CH" : asCountry(lIndex) = TL("SWITZERLAND")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "SY" : asCountry(lIndex) = "SYRIAN ARAB REPUBLIC"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TW" : asCountry(lIndex) = "TAIWAN, PROVINCE OF CHINA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TJ" : asCountry(lIndex) = "TAJIKISTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TZ" : asCountry(lIndex) = "TANZANIA, UNITED REPUBLIC OF"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TH" : asCountry(lIndex) = "THAILAND"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TG" : asCountry(lIndex) = "TOGO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TK" : asCountry(lIndex) = "TOKELAU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TO" : asCountry(lIndex) = "TONGA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TT" : asCountry(lIndex) = "TRINIDAD AND TOBAGO"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TN" : asCountry(lIndex) = "TUNISIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TR" : asCountry(lIndex) = "TURKEY"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TM" : asCountry(lIndex) = "TURKMENISTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TC" : asCountry(lIndex) = "TURKS AND CAICOS ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "TV" : asCountry(lIndex) = "TUVALU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "UG" : asCountry(lIndex) = "UGANDA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "UA" : asCountry(lIndex) = "UKRAINE"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "AE" : asCountry(lIndex) = TL("UNITED ARAB EMIRATES")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "GB" : asCountry(lIndex) = TL("UNITED KINGDOM")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "US" : asCountry(lIndex) = TL("UNITED STATES")
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "UM" : asCountry(lIndex) = "UNITED STATES MINOR OUTLYING ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "UY" : asCountry(lIndex) = "URUGUAY"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "UZ" : asCountry(lIndex) = "UZBEKISTAN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VU" : asCountry(lIndex) = "VANUATU"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VE" : asCountry(lIndex) = "VENEZUELA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VN" : asCountry(lIndex) = "VIETNAM"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VG" : asCountry(lIndex) = "VIRGIN ISLANDS (BRITISH)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "VI" : asCountry(lIndex) = "VIRGIN ISLANDS (U.S.)"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "WF" : asCountry(lIndex) = "WALLIS AND FUTUNA ISLANDS"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "EH" : asCountry(lIndex) = "WESTERN SAHARA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "YE" : asCountry(lIndex) = "YEMEN"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "YU" : asCountry(lIndex) = "YUGOSLAVIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ZM" : asCountry(lIndex) = "ZAMBIA"
        lIndex = lIndex + 1
        asCountryCode(lIndex) = "ZW" : asCountry(lIndex) = "ZIMBABWE"
        lIndex = lIndex + 1
        ' The "ZZ" row is the fallback for both converters: unknown codes resolve to its name and
        ' unknown names resolve to its code. The recursive fallback in ConvertISOCountryCodeToName
        ' ends only because this row exists.
        asCountryCode(lIndex) = "ZZ" : asCountry(lIndex) = TL("other")
        lIndex = lIndex + 1
        ' "??" is not made of letters, but it has length 2, so it passes the length check in
        ' ConvertISOCountryCodeToName and returns the result of TL("Any").
        asCountryCode(lIndex) = "??" : asCountry(lIndex) = TL("Any")
        lIndex = lIndex + 1


        ' Shrinks both arrays from 301 slots to lIndex elements while keeping the filled ones.
        ' With 242 rows, both arrays end as 0 To 241.
        ReDim Preserve asCountryCode(0 To lIndex - 1)
        ReDim Preserve asCountry(0 To lIndex - 1)

        ' The caller loops from 0 to this value minus 1. This count must match the trimmed lengths
        ' of both arrays.
        FillCountryCodeArrays = lIndex

    End Function

    ''' <summary>
    ''' Compares two dates to the whole second, ignoring milliseconds. 10:00:00.900 against
    ''' 10:00:00.100 gives 0, and 10:00:00.900 against 10:00:01.000 gives a negative result. If the
    ''' filter catches an exception, the function returns 0, which reads as equal.
    ''' </summary>
    Public Function CompareDates(ByVal dDate1 As DateTime, ByVal dDate2 As DateTime) As Integer
        Dim sError As String = String.Empty

        Try

            'truncate the milliseconds
            dDate1 = New Date(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
            ' Each rebuilt value has Kind Unspecified. CompareTo looks only at the tick counts, so
            ' a UTC value and a local value with the same clock reading compare as equal.
            dDate2 = New Date(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)

            ' Negative when dDate1 is earlier, zero when both fall in the same second, and
            ' positive when dDate1 is later.
            CompareDates = dDate1.CompareTo(dDate2)

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Splits the first nNumBars records into seven parallel arrays, one per field, at matching
    ''' indexes. An output array that already has exactly nNumBars elements is reused and
    ''' overwritten in place. Nothing, or any other length, gets a fresh array, and the old contents
    ''' are lost.
    ''' </summary>
    Public Sub ConvertBarsInfoToArrays(ByVal atBars() As TypeBarInfo, ByVal nNumBars As Integer, _
        ByRef adDate() As DateTime, ByRef afOpen() As Single, _
        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
        ByRef afVolume() As Single, ByRef afOpenInt() As Single)
        Dim lIndex As Integer
        Dim sError As String = String.Empty

        Try

            'initialize arrays
            If adDate Is Nothing OrElse adDate.Length <> nNumBars Then ReDim adDate(0 To nNumBars - 1)
            ' With nNumBars of 0, each ReDim becomes 0 To -1, an empty array, and the loop below
            ' does nothing. atBars must hold at least nNumBars records, or the loop goes out of
            ' range and the filter decides whether the handler logs it.
            If afOpen Is Nothing OrElse afOpen.Length <> nNumBars Then ReDim afOpen(0 To nNumBars - 1)
            If afHigh Is Nothing OrElse afHigh.Length <> nNumBars Then ReDim afHigh(0 To nNumBars - 1)
            If afLow Is Nothing OrElse afLow.Length <> nNumBars Then ReDim afLow(0 To nNumBars - 1)
            If afClose Is Nothing OrElse afClose.Length <> nNumBars Then ReDim afClose(0 To nNumBars - 1)
            If afVolume Is Nothing OrElse afVolume.Length <> nNumBars Then ReDim afVolume(0 To nNumBars - 1)
            If afOpenInt Is Nothing OrElse afOpenInt.Length <> nNumBars Then ReDim afOpenInt(0 To nNumBars - 1)

            For lIndex = 0 To nNumBars - 1
                ' Index i in every output array refers to the same bar, atBars(i). For example,
                ' with 3 bars, adDate(2) and afClose(2) both come from atBars(2).
                adDate(lIndex) = atBars(lIndex).dDate
                afOpen(lIndex) = atBars(lIndex).tQuote.fOpen
                afHigh(lIndex) = atBars(lIndex).tQuote.fHigh
                afLow(lIndex) = atBars(lIndex).tQuote.fLow
                afClose(lIndex) = atBars(lIndex).tQuote.fClose
                afVolume(lIndex) = atBars(lIndex).tQuote.fVolume
                afOpenInt(lIndex) = atBars(lIndex).tQuote.fOpenInt
            Next lIndex

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' The inverse of ConvertBarsInfoToArrays. The seven input arrays are ByRef but are only read,
    ''' and each must hold at least nNumBars elements. atBars is reused when its length is exactly
    ''' nNumBars; otherwise it is reallocated, and the old records are lost.
    ''' </summary>
    Public Sub ConvertArraysToBarsInfo(ByRef adDate() As DateTime, ByRef afOpen() As Single, _
        ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
        ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nNumBars As Integer, _
        ByRef atBars() As TypeBarInfo)
        Dim lIndex As Integer
        Dim sError As String = String.Empty

        Try

            'initialize arrays
            If atBars Is Nothing OrElse atBars.Length <> nNumBars Then ReDim atBars(0 To nNumBars - 1)

            For lIndex = 0 To nNumBars - 1
                ' Each field of atBars(i) is set from index i of the matching array. Fields beyond
                ' those listed keep whatever the record held before, or their defaults when the
                ' array is new.
                atBars(lIndex).dDate = adDate(lIndex)
                atBars(lIndex).tQuote.fOpen = afOpen(lIndex)
                atBars(lIndex).tQuote.fHigh = afHigh(lIndex)
                atBars(lIndex).tQuote.fLow = afLow(lIndex)
                atBars(lIndex).tQuote.fClose = afClose(lIndex)
                atBars(lIndex).tQuote.fVolume = afVolume(lIndex)
                atBars(lIndex).tQuote.fOpenInt = afOpenInt(lIndex)
            Next lIndex

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the index of the bar dated exactly dDate. When no bar has that date, it returns a
    ''' bitwise-complement negative if bExactMatch is True. Otherwise it returns the first later
    ''' bar, or the last bar when dDate is past the end. With bars dated the 1st, 2nd and 5th,
    ''' searching for the 3rd gives 2, and searching for the 6th also gives 2.
    ''' </summary>
    Public Function FindBarInfo(ByVal atBars() As TypeBarInfo, ByVal nNumBars As Integer, ByVal dDate As DateTime, _
        ByVal bExactMatch As Boolean) As Integer
        Dim nBar As Integer
        Dim sError As String = String.Empty

        Try

            ' The non-generic search compares dDate against each element through the element's
            ' IComparable implementation, and it searches the whole array, whatever nNumBars is.
            ' The records must be sorted by ascending date for the result to mean anything.
            nBar = Array.BinarySearch(atBars, dDate)

            'dont allow negative values if not exact match
            If nBar < 0 AndAlso bExactMatch = False Then
                ' BinarySearch returns the complement of the insertion point for a missing value.
                ' For the example above, searching for the 3rd returns -3, and Not -3 gives 2, the
                ' index of the first later bar.
                nBar = Not nBar
                ' An insertion point past the last bar is pulled back to the last bar. With
                ' nNumBars of 0, a miss becomes 0 and then -1, so callers must still check for a
                ' negative result.
                If nBar >= nNumBars Then nBar = nNumBars - 1
            End If

            ' With bExactMatch True, a miss stays negative. Callers must test for a value below 0
            ' before indexing.
            FindBarInfo = nBar

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' The DateTime-array overload uses the same search and clamping as the overload above, applied
    ''' directly to a sorted date array. It gives the same results for the same dates.
    ''' </summary>
    Public Function FindBarInfo(ByVal adDate() As DateTime, ByVal nNumBars As Integer, ByVal dDate As DateTime, _
        ByVal bExactMatch As Boolean) As Integer
        Dim nBar As Integer
        Dim sError As String = String.Empty

        Try

            ' The generic search compares DateTime values directly. As above, it covers the full
            ' array, and nNumBars only bounds the clamped result.
            nBar = Array.BinarySearch(Of DateTime)(adDate, dDate)

            'dont allow negative values if not exact match
            If nBar < 0 AndAlso bExactMatch = False Then
                nBar = Not nBar
                If nBar >= nNumBars Then nBar = nNumBars - 1
            End If

            FindBarInfo = nBar

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Converts a date to US Eastern time, with daylight saving applied for that date. If the zone
    ''' lookup or the conversion throws and the filter accepts it, the function returns the default
    ''' Date value.
    ''' </summary>
    Public Function EasternTime(ByVal dDate As Date) As Date
        Dim tiZone As TimeZoneInfo
        Dim sError As String = String.Empty

        Try

            ' Looks up the Windows zone ID on every call. If the system has no zone with this ID,
            ' FindSystemTimeZoneById throws TimeZoneNotFoundException.
            tiZone = TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time")
            ' A Local or Unspecified dDate is treated as the machine's local time, and a Utc dDate
            ' is treated as UTC. A date already in Eastern time but marked Unspecified is
            ' therefore converted again.
            EasternTime = TimeZoneInfo.ConvertTime(dDate, tiZone)

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' A typed alternative to IIf that returns the declared type rather than Object. Both values
    ''' are ordinary ByVal arguments, so the caller evaluates both before the call whichever one is
    ''' returned. The overload is chosen from the argument types: two Integers pick this one, and an
    ''' Integer mixed with a Double picks the Double overload.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal nTrue As Integer, ByVal nFalse As Integer) As Integer
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = nTrue
                Exit Function
            End If

            TIIf = nFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Long version of the same rule. When the filter catches an exception, it returns 0.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal nTrue As Long, ByVal nFalse As Long) As Long
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = nTrue
                Exit Function
            End If

            TIIf = nFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Single version. Arguments that are Double values need the Double overload, or they are
    ''' narrowed under Option Strict Off.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal fTrue As Single, ByVal fFalse As Single) As Single
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = fTrue
                Exit Function
            End If

            TIIf = fFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Double version. It is the overload chosen when one argument is a Double literal such as 2.5.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal dTrue As Double, ByVal dFalse As Double) As Double
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = dTrue
                Exit Function
            End If

            TIIf = dFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Boolean version. When an exception is caught, it returns False whichever branch was meant.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal bTrue As Boolean, ByVal bFalse As Boolean) As Boolean
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = bTrue
                Exit Function
            End If

            TIIf = bFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' String version. Nothing passes through unchanged, so a Nothing argument comes back as
    ''' Nothing, not an empty string.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal sTrue As String, ByVal sFalse As String) As String
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = sTrue
                Exit Function
            End If

            TIIf = sFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' DateTime version. The returned value keeps the Kind of whichever argument was chosen.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal dTrue As DateTime, ByVal dFalse As DateTime) As DateTime
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = dTrue
                Exit Function
            End If

            TIIf = dFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' System.Drawing.Color version. The chosen color structure is returned as passed, including
    ''' its alpha and any name it carries.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal oTrue As System.Drawing.Color, ByVal oFalse As System.Drawing.Color) As System.Drawing.Color
        Dim sError As String = String.Empty

        Try

            If bCondition Then
                TIIf = oTrue
                Exit Function
            End If

            TIIf = oFalse

        Catch Excep As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)   ' Call this just in case it was a true native exception        
            modOTError.LogError(Excep, Err.Number, Err.Description, Excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

#End Region

End Module
