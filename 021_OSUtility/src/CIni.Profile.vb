' Gives CIni its four profile-string calls, either through the Native functions or, when the
' platform is not Win32NT, through a managed INI reader and writer. Each managed call reads the
' whole file into a list of lines and finds a section and key by trimmed, case-insensitive name,
' taking the first match. A section runs from its header to the next header or the end of the
' file. The writing calls edit that list and write it all back, holding one shared lock from the
' read to the write, so two writers in this process cannot drop each other's changes.
Option Strict On
Option Explicit On

''' <summary>
''' The four kernel32 profile-string calls CIni makes. On Windows they go to kernel32; where it is
''' missing (Mono on Linux) the same INI files are read and written here, with the buffer results
''' the callers rely on: a value cut short returns nSize - 1, a list of names cut short nSize - 2.
''' </summary>
Partial Public Class CIni

    ''' <summary>
    ''' True on every platform other than Win32NT, so only Win32NT takes the native path.
    ''' </summary>
    Private Shared ReadOnly mbNoKernel32 As Boolean = (Environment.OSVersion.Platform <> PlatformID.Win32NT)
    ''' <summary>
    ''' One lock for all INI files, not one per path. Monitor locks are re-entrant, so ReadIniLines
    ''' can take it again inside WPPS.
    ''' </summary>
    Private Shared ReadOnly moIniFileLock As New Object

    Private Shared Function GPPS(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeGPPS(sSection, sItem, sDefault, lpReturnedString, nSize, lpFileName)

        ' Reading takes the lock only while the file is read, so a lookup never sees a
        ' half-written file.
        Dim oLines As List(Of String) = ReadIniLines(lpFileName)
        Dim nStart As Integer = FindIniSection(oLines, sSection)
        Dim nLine As Integer

        If sItem Is Nothing Then
            ' Every key name of the section, each ended by a null.
            Dim oNames As New List(Of String)
            If nStart >= 0 Then
                For nLine = nStart + 1 To IniSectionEnd(oLines, nStart) - 1
                    ' Lines without an '=' count as keys, and duplicate keys are listed once per
                    ' line.
                    If IniKey(oLines(nLine)) IsNot Nothing Then oNames.Add(IniKey(oLines(nLine)))
                Next nLine
            End If
            Return CopyIniNames(oNames, lpReturnedString, nSize)
        End If

        Dim sValue As String = Nothing
        If nStart >= 0 Then
            nLine = FindIniKey(oLines, nStart, sItem)
            If nLine >= 0 Then sValue = IniValue(oLines(nLine))
        End If
        ' Only trailing white space is trimmed from the default. A missing default gives an empty
        ' value.
        If sValue Is Nothing Then sValue = If(sDefault, "").TrimEnd()
        If sValue.Length > nSize - 1 Then sValue = sValue.Substring(0, Math.Max(nSize - 1, 0))
        ' The result is padded with nulls to nSize characters and always gets at least one null.
        ' For example, "ab" with nSize 5 gives "ab" and three nulls and returns 2. "abcdef" with
        ' nSize 5 gives "abcd" and one null and returns 4.
        lpReturnedString = sValue & New String(ChrW(0), Math.Max(nSize - sValue.Length, 1))
        Return sValue.Length
    End Function

    Private Shared Function WPPS(ByVal sSection As String, ByVal sItem As String, ByVal sNewValue As String, ByVal lpFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeWPPS(sSection, sItem, sNewValue, lpFileName)

        SyncLock moIniFileLock
            Dim oLines As List(Of String) = ReadIniLines(lpFileName)
            Dim nStart As Integer = FindIniSection(oLines, sSection)
            Dim nLine As Integer

            If sItem Is Nothing Then
                ' A null item removes the whole section.
                If nStart >= 0 Then oLines.RemoveRange(nStart, IniSectionEnd(oLines, nStart) - nStart)
            ElseIf nStart < 0 Then
                ' Deleting from a missing section changes nothing and returns 1 without touching
                ' the file.
                If sNewValue Is Nothing Then Return 1
                ' A new section is appended at the end of the file with no blank line before it.
                oLines.Add("[" & sSection & "]")
                oLines.Add(sItem & "=" & sNewValue)
            Else
                nLine = FindIniKey(oLines, nStart, sItem)
                If sNewValue Is Nothing Then
                    ' A null value removes the item.
                    If nLine >= 0 Then oLines.RemoveAt(nLine)
                ElseIf nLine >= 0 Then
                    ' The whole line is rewritten from sItem as passed, so its old spacing and
                    ' quotes are lost.
                    oLines(nLine) = sItem & "=" & sNewValue
                Else
                    ' The new item goes after the last non-blank line of the section, or right
                    ' after the header if the section holds nothing.
                    oLines.Insert(IniSectionLastLine(oLines, nStart) + 1, sItem & "=" & sNewValue)
                End If
            End If
            ' Every path that reaches this line rewrites the file, even when a section to remove
            ' was not found.
            Return WriteIniLines(lpFileName, oLines)
        End SyncLock
    End Function

    Private Shared Function GetPrivateProfileSectionNames(ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        If Not mbNoKernel32 Then Return NativeGetPrivateProfileSectionNames(lpReturnedString, nSize, lpFileName)

        Dim oNames As New List(Of String)
        For Each sLine As String In ReadIniLines(lpFileName)
            ' Headers are listed in file order, and duplicate headers appear more than once.
            If IniSectionName(sLine) IsNot Nothing Then oNames.Add(IniSectionName(sLine))
        Next sLine
        Return CopyIniNames(oNames, lpReturnedString, nSize)
    End Function

    ''' <summary>
    ''' lpString holds "key=value" entries, each ended by a null, and replaces the whole section.
    ''' </summary>
    Private Shared Function WritePrivateProfileSection(ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
        If Not mbNoKernel32 Then Return NativeWritePrivateProfileSection(lpAppName, lpString, lpFileName)

        SyncLock moIniFileLock
            Dim oLines As List(Of String) = ReadIniLines(lpFileName)
            Dim nStart As Integer = FindIniSection(oLines, lpAppName)
            Dim oEntries As New List(Of String)

            For Each sEntry As String In If(lpString, "").Split(ChrW(0))
                ' The list ends at the first empty entry. So "a=1", null, "b=2", null, null gives
                ' the two entries a=1 and b=2.
                If sEntry.Length = 0 Then Exit For
                oEntries.Add(sEntry)
            Next sEntry
            If nStart >= 0 Then
                ' This removes the lines from after the header through the last non-blank line.
                ' Trailing blank lines stay and keep parting the section from the next one.
                oLines.RemoveRange(nStart + 1, IniSectionLastLine(oLines, nStart) - nStart)
                ' A null string also drops the header, which removes the section.
                If lpString Is Nothing Then oLines.RemoveAt(nStart)
            ElseIf lpString IsNot Nothing Then
                nStart = oLines.Count
                oLines.Add("[" & lpAppName & "]")
            End If
            If lpString IsNot Nothing Then oLines.InsertRange(nStart + 1, oEntries)
            Return WriteIniLines(lpFileName, oLines)
        End SyncLock
    End Function

    Private Shared Function ReadIniLines(ByVal sPath As String) As List(Of String)
        SyncLock moIniFileLock
            If Not IO.File.Exists(sPath) Then Return New List(Of String)
            Return New List(Of String)(IO.File.ReadAllLines(sPath, Text.Encoding.Default))
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns 1 when written, 0 when the file cannot be written, as kernel32 does.
    ''' </summary>
    Private Shared Function WriteIniLines(ByVal sPath As String, ByVal oLines As List(Of String)) As Integer
        Try
            ' Lines are joined with CRLF and end with one. Reading and writing both use
            ' Encoding.Default, so text round-trips in one encoding.
            IO.File.WriteAllText(sPath, String.Join(ControlChars.CrLf, oLines) & ControlChars.CrLf, Text.Encoding.Default)
            Return 1
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return 0
        End Try
    End Function

    Private Shared Function IniSectionName(ByVal sLine As String) As String
        Dim sText As String = sLine.Trim()

        ' "[ x ] ; note" gives "x". "[]" gives an empty name, which still counts as a header.
        If sText.StartsWith("[") AndAlso sText.IndexOf("]"c) > 0 Then
            Return sText.Substring(1, sText.IndexOf("]"c) - 1).Trim()
        End If
        Return Nothing
    End Function

    Private Shared Function IniKey(ByVal sLine As String) As String
        Dim sText As String = sLine.Trim()

        ' Blank lines, comments starting with ";" and section headers have no key.
        If sText.Length = 0 OrElse sText.StartsWith(";") OrElse IniSectionName(sText) IsNot Nothing Then Return Nothing
        If sText.IndexOf("="c) < 0 Then Return sText
        Return sText.Substring(0, sText.IndexOf("="c)).Trim()
    End Function

    ''' <summary>
    ''' The text after the first '=', trimmed, without one pair of enclosing quotes.
    ''' </summary>
    Private Shared Function IniValue(ByVal sLine As String) As String
        Dim nPos As Integer = sLine.IndexOf("="c)
        Dim sText As String

        If nPos < 0 Then Return ""
        sText = sLine.Substring(nPos + 1).Trim()
        ' Quotes are stripped only when both ends hold the same quote character. So 'abc' gives
        ' abc, but "abc' is kept as it is.
        If sText.Length >= 2 AndAlso (sText(0) = """"c OrElse sText(0) = "'"c) AndAlso sText(sText.Length - 1) = sText(0) Then
            sText = sText.Substring(1, sText.Length - 2)
        End If
        Return sText
    End Function

    Private Shared Function FindIniSection(ByVal oLines As List(Of String), ByVal sSection As String) As Integer
        Dim nLine As Integer

        If sSection Is Nothing Then Return -1
        For nLine = 0 To oLines.Count - 1
            ' IniSectionName returns Nothing for lines that are not headers. Nothing compares as
            ' less than any string, so those lines never match.
            If String.Compare(IniSectionName(oLines(nLine)), sSection.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then Return nLine
        Next nLine
        Return -1
    End Function

    Private Shared Function IniSectionEnd(ByVal oLines As List(Of String), ByVal nStart As Integer) As Integer
        Dim nLine As Integer = nStart + 1

        While nLine < oLines.Count AndAlso IniSectionName(oLines(nLine)) Is Nothing
            nLine += 1
        End While
        ' The result is exclusive: it is the index of the next header, or oLines.Count.
        Return nLine
    End Function

    ''' <summary>
    ''' The last line of the section that is not blank, so new items go before the blank lines that
    ''' part it from the next section.
    ''' </summary>
    Private Shared Function IniSectionLastLine(ByVal oLines As List(Of String), ByVal nStart As Integer) As Integer
        Dim nLine As Integer = IniSectionEnd(oLines, nStart) - 1

        While nLine > nStart AndAlso oLines(nLine).Trim().Length = 0
            nLine -= 1
        End While
        ' Returns nStart itself when the section has only blank lines or none.
        Return nLine
    End Function

    Private Shared Function FindIniKey(ByVal oLines As List(Of String), ByVal nStart As Integer, ByVal sItem As String) As Integer
        Dim nLine As Integer

        For nLine = nStart + 1 To IniSectionEnd(oLines, nStart) - 1
            ' sItem must not be Nothing here. Both callers have already handled that case.
            If String.Compare(IniKey(oLines(nLine)), sItem.Trim(), StringComparison.OrdinalIgnoreCase) = 0 Then Return nLine
        Next nLine
        Return -1
    End Function

    ''' <summary>
    ''' Names each ended by a null, then a final null. A list that does not fit is cut and returns
    ''' nSize - 2.
    ''' </summary>
    Private Shared Function CopyIniNames(ByVal oNames As List(Of String), ByRef lpReturnedString As String, ByVal nSize As Integer) As Integer
        Dim sList As String = ""

        For Each sName As String In oNames
            sList &= sName & ChrW(0)
        Next sName
        ' For the names "a" and "bc", sList is "a", null, "bc", null, which is 5 characters. With
        ' nSize 6 it is cut to "a", null, "bc" plus two nulls, and 4 is returned.
        If sList.Length > nSize - 2 Then
            lpReturnedString = sList.Substring(0, Math.Max(nSize - 2, 0)) & New String(ChrW(0), 2)
            Return Math.Max(nSize - 2, 0)
        End If
        ' Since sList fits in nSize - 2, the padding is at least two nulls. With nSize 8 the same
        ' list gets three nulls and 5 is returned. An empty list returns 0 with nSize nulls.
        lpReturnedString = sList & New String(ChrW(0), nSize - sList.Length)
        Return sList.Length
    End Function
End Class
