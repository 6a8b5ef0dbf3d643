' Keeps a named group of CNSSymbol entries that is saved as a text file whose name is built from
' the group's name and symbol. Call one of the Initialize overloads first, since every other
' member works from the fields they set. Load reads the file into the sorted collection one line
' per symbol, the add, remove and query methods change or read that collection in memory, and Save
' writes it back. The shared ToFileName/ParseFileName and SymbolToString/ParseSymbol pairs define
' the file-name and line formats, and each pair is meant to read back what the other writes. Every
' public member catches only the exceptions FilterNativeException accepts, logs them with
' LogError, and then returns the default value.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports OSUtility
Imports EldeLin

''' <summary>
''' Exposes the class to COM under the three identifiers declared below.
''' </summary>
<ComClass(CCustomGroup.ClassId, CCustomGroup.InterfaceId, CCustomGroup.EventsId)> _
Public Class CCustomGroup
    
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "5CC7A071-AD79-4E40-9021-A2E5911DBECD"
    Public Const InterfaceId As String = "463CD0DE-6CC5-4596-A1A7-DF8EABDB5DB8"
    Public Const EventsId As String = "1BE43E93-60A4-4B6B-A183-45B9127A16BD"
#End Region

    ''' <summary>
    ''' Group symbol. Together with msName it makes up the file name (see ToFileName).
    ''' </summary>
    Private msSymbol As String
    Private msName As String
    ''' <summary>
    ''' Full path of the group's text file. Load, Save, Rename and Delete all act on this path.
    ''' </summary>
    Private msFileName As String
    ''' <summary>
    ''' Symbols keyed by CNSSymbol.Key, so that duplicates are dropped. Because the list stays
    ''' sorted by key, Save and GetSymbols return entries in key order, not in insertion order.
    ''' </summary>
    Private mcolSymbols As SortedList

    ''' <summary>
    ''' Builds the file path from a folder, symbol and name. For example, folder "C:\G" with a
    ''' converted name "Tech" and symbol "TK" gives "C:\G\Tech(TK).TXT".
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, _
                          ByVal sSymbol As String, _
                          ByVal sName As String)

        Dim sProcName As String = String.Empty

        Try

            msSymbol = sSymbol
            msName = sName
            ' The passed symbol and name are stored as given, while the path uses the forms
            ' converted by CFileDatabase.SymbolToFile.
            msFileName = ToFileName(sPath, sSymbol, sName)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    ''' <summary>
    ''' Does the reverse of the other overload: it keeps the path and recovers the symbol and name
    ''' from it. The Boolean that ParseFileName returns is ignored here.
    ''' </summary>
    Public Sub Initialize(ByVal sFileName As String)

        Dim sProcName As String = String.Empty

        Try

            msFileName = sFileName
            ParseFileName(sFileName, msSymbol, msName)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    Public ReadOnly Property Symbol() As String
        Get

            Dim sProcName As String = String.Empty

            Try

                Symbol = msSymbol

            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

            End Try
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get

            Dim sProcName As String = String.Empty

            Try

                Name = msName

            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gives the name followed by the symbol in parentheses. For example, name "Tech" and symbol
    ''' "TK" give "Tech (TK)".
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get

            Dim sProcName As String = String.Empty

            Try

                DisplayName = String.Format("{0} ({1})", msName, msSymbol)

            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

            End Try
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get

            Dim sProcName As String = String.Empty

            Try

                Count = mcolSymbols.Count

            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Keeps the symbol and folder, and builds a new file name from the new name. If no file exists
    ''' yet, only the fields change. If RenameFile throws and the exception is caught, the fields
    ''' keep their old values, because they are assigned after the call.
    ''' </summary>
    Public Sub Rename(ByVal sNewName As String)

        Dim sProcName As String = String.Empty

        Try

            Dim sNewFileName As String = ToFileName(IO.Path.GetDirectoryName(msFileName), msSymbol, sNewName)

            If File.Exists(msFileName) Then Call RenameFile(msFileName, sNewFileName, 3)

            msName = sNewName
            msFileName = sNewFileName

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the in-memory contents with the file's contents. Unload runs first, so a missing or
    ''' blank file leaves the group empty instead of keeping stale entries.
    ''' </summary>
    Public Sub Load()

        Dim sProcName As String = String.Empty

        Try

            Dim oSymbol As CNSSymbol

            Call Unload()

            If Not File.Exists(msFileName) Then Exit Sub

            Dim sText As String
            ' The True argument lets StreamReader detect the encoding from a byte-order mark.
            Dim oStream As New StreamReader(msFileName, True)
            Try
                sText = oStream.ReadToEnd()
            Finally
                Call oStream.Close()
            End Try

            If sText Is Nothing OrElse sText.Trim.Length = 0 Then Exit Sub

            ' Lines are split only on CR+LF, which matches what Save's WriteLine produces on
            ' Windows. Blank lines, including the one after the final line break, are skipped
            ' because ParseSymbol returns False for them.
            Dim asLines() As String = Split(sText, vbCrLf)

            Dim sSymbol, sCountry, sExchange As String
            Dim nSymbolType As enuSymbolType

            For I As Integer = 0 To asLines.Length - 1

                If ParseSymbol(asLines(I), sSymbol, sCountry, sExchange, nSymbolType) Then

                    oSymbol = New CNSSymbol(sSymbol, sCountry, sExchange, nSymbolType)
                    ' When two lines produce the same Key, the first one wins and later duplicates
                    ' are dropped silently.
                    If Not mcolSymbols.Contains(oSymbol.Key) Then Call mcolSymbols.Add(oSymbol.Key, oSymbol)

                End If

            Next

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    ''' <summary>
    ''' Overwrites the whole file with one line per symbol, in key order. An empty group produces an
    ''' empty file, and Load reads that back as an empty group.
    ''' </summary>
    Public Sub Save()

        Dim sProcName As String = String.Empty

        Try

            Dim oSymbol As CNSSymbol
            Dim oStream As New StreamWriter(msFileName)
            Try
                For Each oSymbol In mcolSymbols.Values
                    oStream.WriteLine(SymbolToString(oSymbol))
                Next
            Finally
                Call oStream.Close()
            End Try

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    Public Sub Unload()

        Dim sProcName As String = String.Empty

        Try

            Call mcolSymbols.Clear()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    ''' <summary>
    ''' Removes the file first and then the in-memory entries, so after this call Load would find
    ''' nothing.
    ''' </summary>
    Public Sub Delete()

        Dim sProcName As String = String.Empty

        Try

            If File.Exists(msFileName) Then Call File.Delete(msFileName)
            Call Unload()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    ''' <summary>
    ''' Adding a symbol whose Key is already present does nothing. The existing entry is not
    ''' replaced.
    ''' </summary>
    Public Sub AddSymbol(ByVal oSymbol As CNSSymbol)

        Dim sProcName As String = String.Empty

        Try

            If Not mcolSymbols.Contains(oSymbol.Key) Then Call mcolSymbols.Add(oSymbol.Key, oSymbol)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    Public Sub RemoveSymbol(ByVal sKey As String)

        Dim sProcName As String = String.Empty

        Try

            If mcolSymbols.Contains(sKey) Then Call mcolSymbols.Remove(sKey)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Sub

    Public Function SymbolExists(ByVal sKey As String) As Boolean

        Dim sProcName As String = String.Empty

        Try

            SymbolExists = mcolSymbols.Contains(sKey)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Fills the caller's array in key order and returns the count. With zero symbols, ReDim to -1
    ''' gives an empty array and the function returns 0.
    ''' </summary>
    Public Function GetSymbols(ByRef aoSymbols() As CNSSymbol) As Integer

        Dim sProcName As String = String.Empty

        Try

            ReDim aoSymbols(mcolSymbols.Count - 1)
            mcolSymbols.Values.CopyTo(aoSymbols, 0)
            GetSymbols = mcolSymbols.Count

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    Public Function GetNumSymbols() As Integer

        Dim sProcName As String = String.Empty

        Try

            GetNumSymbols = mcolSymbols.Count

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Combines the converted name and symbol into "name(symbol).TXT". Only the name is used when
    ''' the symbol is blank or matches the name, ignoring case. For example, symbol "abc" with name
    ''' "ABC" gives "ABC.TXT".
    ''' </summary>
    Public Shared Function ToFileName(ByVal sPath As String, _
                                      ByVal sSymbol As String, _
                                      ByVal sName As String) As String

        Const BLANK As String = ""

        Dim sProcName As String = String.Empty

        Try

            sSymbol = CFileDatabase.SymbolToFile(sSymbol)
            sName = CFileDatabase.SymbolToFile(sName)

            ' The case-insensitive match here is what lets ParseFileName, which sets the symbol
            ' equal to the name when there are no parentheses, read these shorter file names back.
            If sSymbol = BLANK OrElse String.Compare(sSymbol, sName, True) = 0 Then

                ToFileName = IO.Path.Combine(sPath, sName & ".TXT")

            Else

                ToFileName = IO.Path.Combine(sPath, sName & "(" & sSymbol & ").TXT")

            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Reads the text inside the last pair of parentheses as the symbol and everything before it as
    ''' the name. For example, "Tech(TK, X).TXT" gives symbol "TK" and name "Tech", because only the
    ''' part before the first comma is kept. Returns True on success and False when an exception is
    ''' caught and logged.
    ''' </summary>
    Public Shared Function ParseFileName(ByVal sFullFileName As String, _
                                         ByRef sSymbol As String, _
                                         ByRef sName As String) As Boolean

        Dim sProcName As String = String.Empty

        Try

            Dim sTemp As String = IO.Path.GetFileNameWithoutExtension(sFullFileName)
            sTemp = CFileDatabase.MakeReadableFileName(sTemp)

            Dim nPosL As Integer = sTemp.LastIndexOf("("c)
            Dim nPosR As Integer = sTemp.LastIndexOf(")"c)
            ' Without a ")" that comes after the last "(", the whole file name is used as both the
            ' name and the symbol, matching the short form that ToFileName produces.
            If nPosL >= 0 AndAlso nPosR >= 0 AndAlso nPosR > nPosL Then

                Dim asTemp() As String = sTemp.Substring(nPosL + 1, nPosR - nPosL - 1).Split(","c)
                sSymbol = asTemp(0).Trim
                sName = sTemp.Substring(0, nPosL).Trim

            Else

                sName = sTemp.Trim
                sSymbol = sName

            End If

            Return True

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Writes "country:exchange:symbol", "exchange:symbol", or just the symbol, depending on which
    ''' parts are empty. A country with an empty exchange still gives three parts, such as "US::TK",
    ''' so ParseSymbol reads the exchange back as empty.
    ''' </summary>
    Public Shared Function SymbolToString(ByVal oSymbol As CNSSymbol) As String

        Dim sProcName As String = String.Empty

        Try

            If oSymbol.Country Is Nothing OrElse oSymbol.Country.Length = 0 Then
                If oSymbol.Exchange Is Nothing OrElse oSymbol.Exchange.Length = 0 Then
                    Return oSymbol.Symbol
                Else
                    Return (oSymbol.Exchange & ":" & oSymbol.Symbol)
                End If
            Else
                Return (oSymbol.Country & ":" & oSymbol.Exchange & ":" & oSymbol.Symbol)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Shadows rather than overrides Object.ToString, so a call through an Object reference does
    ''' not reach this version. Returns "symbol-name", for example "TK-Tech".
    ''' </summary>
    Public Shadows Function ToString() As String

        Dim sProcName As String = String.Empty

        Try

            ToString = msSymbol & "-" & msName

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try

    End Function

    ''' <summary>
    ''' Reads one line written by SymbolToString. Any missing country or exchange is filled from the
    ''' CCustomGroupManager defaults, so a one-part line "TK" comes back with the default country
    ''' and exchange, not empty ones. The symbol type is always worked out from the symbol text,
    ''' because the line does not store it.
    ''' </summary>
    Private Function ParseSymbol(ByVal sFullSymbol As String, _
                                 ByRef sSymbol As String, _
                                 ByRef sCountry As String, _
                                 ByRef sExchange As String, _
                                 ByRef nSymbolType As enuSymbolType) As Boolean

        If sFullSymbol Is Nothing Or sFullSymbol.Trim.Length = 0 Then Return False

        Dim asTokens() As String = sFullSymbol.Split(":"c)

        Select Case asTokens.Length
            Case 1
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = CCustomGroupManager.msDefExchange
                sSymbol = asTokens(0)
            Case 2
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = asTokens(0)
                sSymbol = asTokens(1)
            ' With more than three colon-separated parts, only the first three are used and the
            ' rest are ignored.
            Case Else
                sCountry = asTokens(0)
                sExchange = asTokens(1)
                sSymbol = asTokens(2)
        End Select

        nSymbolType = CNSSymbol.TypeFromSymbol(sSymbol)

        Return True

    End Function

End Class
