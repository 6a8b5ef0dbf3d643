' Exercises CIni's shared INI-file calls on temporary files. The reads cover section and key names
' in any case, trimmed and quoted values, and defaults for missing items. The writes cover new
' items and sections, which can be listed afterwards. Long values and many keys must come back
' whole, and passing Nothing deletes an item or a whole section.
Imports System.IO

''' <summary>
''' INI files through CIni's shared calls, which go to kernel32 on Windows and to CIni's own
''' reader and writer where kernel32 is missing.
''' </summary>
Public Class IniFileTests

    ''' <summary>
    ''' Each call makes a new directory, so no test sees another's file. Passing Nothing leaves the
    ''' file uncreated, so the first save has to create it.
    ''' </summary>
    Private Shared Function IniPath(ByVal sText As String) As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "osutility-ini-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sPath As String = Path.Combine(sDir, "NANEXX.INI")
        If sText IsNot Nothing Then File.WriteAllText(sPath, sText)
        Return sPath
    End Function

    <Fact>
    Public Sub IniFileValuesAreReadWrittenAndListed()
        ' The sample holds a comment line, a value with spaces around it, a quoted value and a
        ' blank line ending [Server]; the asserts below rely on each of these.
        Dim sPath As String = IniPath("; vendor settings" & vbCrLf & "[Server]" & vbCrLf & "Address = 127.0.0.1 " & vbCrLf & "Port=7100" & vbCrLf & vbCrLf & "[User]" & vbCrLf & "Name=""trader one""" & vbCrLf)

        ' The section and key match despite their case, and the trailing space after the address
        ' is dropped.
        Assert.Equal("127.0.0.1", CIni.LoadStringFromIni(sPath, "server", "ADDRESS", "none"))
        Assert.Equal("trader one", CIni.LoadStringFromIni(sPath, "User", "Name", ""))
        Assert.Equal("none", CIni.LoadStringFromIni(sPath, "Server", "Missing", "none"))

        CIni.SaveStringToIni(sPath, "Server", "Timeout", "30")
        CIni.SaveStringBooleanToIni(sPath, "Log", "Enabled", True)
        Assert.Equal("30", CIni.LoadStringFromIni(sPath, "Server", "Timeout", ""))
        Assert.True(CIni.LoadStringBooleanFromIni(sPath, "Log", "Enabled", False))
        ' Sections are listed in file order, with the new "Log" section last.
        Assert.Equal(New String() {"Server", "User", "Log"}, CIni.LoadSectionNamesFromIni(sPath).ToArray())

        Dim oSection As SortedList = CIni.LoadSectionFromIni(sPath, "Server", "")
        Assert.Equal(New Object() {"Address", "Port", "Timeout"}, New ArrayList(oSection.Keys).ToArray())
        Assert.Equal("7100", oSection("Port"))
        ' The new item goes into its own section, before the blank line that ends it.
        Assert.Equal(Array.IndexOf(File.ReadAllLines(sPath), "Port=7100") + 1, Array.IndexOf(File.ReadAllLines(sPath), "Timeout=30"))
    End Sub

    <Fact>
    Public Sub LongValuesGrowTheBufferUntilTheyFit()
        ' A 150-character value, then 31 keys in one section (Long plus Key1..Key30); both reads
        ' must return everything.
        Dim sLong As String = New String("x"c, 60) & New String("y"c, 90)
        Dim sPath As String = IniPath(Nothing)

        CIni.SaveStringToIni(sPath, "A", "Long", sLong)
        Assert.Equal(sLong, CIni.LoadStringFromIni(sPath, "A", "Long", ""))
        For nKey As Integer = 1 To 30
            CIni.SaveStringToIni(sPath, "A", "Key" & nKey, CStr(nKey))
        Next nKey
        Assert.Equal(31, CIni.LoadSectionFromIni(sPath, "A", "").Count)
    End Sub

    <Fact>
    Public Sub NothingRemovesAnItemOrASectionAndASectionIsReplacedWhole()
        Dim sPath As String = IniPath("[A]" & vbCrLf & "x=1" & vbCrLf & "y=2" & vbCrLf & "[B]" & vbCrLf & "z=3" & vbCrLf)

        ' Nothing as the value removes only that key; y stays in the section.
        CIni.SaveStringToIni(sPath, "A", "x", Nothing)
        Assert.Equal("gone", CIni.LoadStringFromIni(sPath, "A", "x", "gone"))
        Assert.Equal("2", CIni.LoadStringFromIni(sPath, "A", "y", ""))

        ' The section text is key=value pairs split by NUL and ended by a double NUL. It replaces
        ' the whole section, so the old z is gone; the path comes last here.
        CIni.SaveSectionToIni("B", "p=7" & ChrW(0) & "q=8" & ChrW(0) & ChrW(0), sPath)
        Assert.Equal("", CIni.LoadStringFromIni(sPath, "B", "z", ""))
        Assert.Equal("8", CIni.LoadStringFromIni(sPath, "B", "q", ""))

        ' Nothing for both key and value removes section A with all its items.
        CIni.SaveStringToIni(sPath, "A", Nothing, Nothing)
        Assert.Equal(New String() {"B"}, CIni.LoadSectionNamesFromIni(sPath).ToArray())
        ' A file that does not exist reads as empty.
        Assert.Empty(CIni.LoadSectionNamesFromIni(sPath & ".missing"))
    End Sub
End Class
