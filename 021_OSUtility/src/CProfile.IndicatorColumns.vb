' Reads indicator column definitions from the Columns table of the profile or config DAO database
' into parallel arrays or sorted lists, converts an indicator's settings to and from a small XML
' string, and looks up periods and dynamic-scan flags. LoadIndicatorColumnsVT fills the shared
' masIndicatorColumns and masIndicatorColumnsSettings cache, and GetIndicatorColumnsVT calls it
' whenever that cache is Nothing. The other column queries read the database on every call, build
' their column names from msSymbolType, and use goProfile.GlobalScope to choose between the config
' and profile databases. BuildIndicatorColumnSettings and AddIndicatorParameters write the XML
' that ReadIndicatorColumnSettings parses back, and CreateIndicatorObject applies the parsed
' values to an indicator. Each public method wraps its body in a Try whose filter logs caught
' exceptions, after which the method returns its type's default value.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports dao
Imports EldeLin


Partial Public Class CProfile
    Implements IDisposable, EldeLin.IWorld

    ''' <summary>
    ''' Returns the number of cached class 0 columns and gives the caller copies of the cached names
    ''' and settings.
    ''' </summary>
    Public Shared Function GetIndicatorColumnsVT(ByRef asFields() As String, ByRef asSettings() As String) As Integer

        Dim sMsg As String = String.Empty

        Try
            Dim nCount As Integer = 0

            ' The cache is Nothing before the first load and again after a failed load, so this
            ' check also retries after an error; an exception from the load reaches this method's
            ' filter.
            If (masIndicatorColumns Is Nothing) Then
                LoadIndicatorColumnsVT()
            End If

            ' Array.Clone gives the caller separate arrays, so changing them leaves the shared
            ' cache untouched, and each later call hands out fresh copies.
            asFields = CType(masIndicatorColumns.Clone, String())
            asSettings = CType(masIndicatorColumnsSettings.Clone, String())

            nCount = asFields.Length

            Return nCount

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads ColName and Memo from the class 0 rows of the profile database, always that database,
    ''' into the two shared arrays, one index per row, and returns the row count.
    ''' </summary>
    Friend Shared Function LoadIndicatorColumnsVT() As Integer

        Dim rsTemp As dao.Recordset
        Dim sSQL As String
        Dim i As Integer = 0

        ' Both cache fields are replaced before the query runs and are set back to Nothing if the
        ' load fails, so a later call loads them again. Errors are passed on to the caller.
        ReDim masIndicatorColumns(-1)
        ReDim masIndicatorColumnsSettings(-1)

        sSQL = "SELECT * From [Columns] WHERE [Class]=0"
        rsTemp = Nothing
        Try
            rsTemp = goGlobals.gdbProfile.OpenRecordset(sSQL)

            Do While rsTemp.EOF = False
                ' Growth example: the arrays start with length 0, so row 0 triggers ReDim
                ' Preserve(8), which gives nine slots (0 to 8), and row 9 grows them again. The
                ' settings array is sized from the column array after that array has already
                ' grown, so it is never shorter.
                If (masIndicatorColumns.Length <= i) Then
                    ReDim Preserve masIndicatorColumns(masIndicatorColumns.Length + 8)
                    ReDim Preserve masIndicatorColumnsSettings(masIndicatorColumns.Length + 8)
                End If

                masIndicatorColumns(i) = CStr(rsTemp.Fields("ColName").Value)
                masIndicatorColumnsSettings(i) = CStr(rsTemp.Fields("Memo").Value)

                i += 1
                rsTemp.MoveNext()
            Loop
        Catch
            masIndicatorColumns = Nothing
            masIndicatorColumnsSettings = Nothing
            Throw
        Finally
            ' rsTemp stays Nothing when OpenRecordset throws, hence the guard; otherwise the
            ' recordset is closed whether reading succeeds or fails.
            If rsTemp IsNot Nothing Then rsTemp.Close()
        End Try

        ' Trim example: with three rows the length is 9 but i is 3, so ReDim Preserve(2) keeps
        ' exactly three entries. With no rows the length 0 already equals i, so the cache stays a
        ' zero-length array rather than Nothing and is not reloaded on the next call.
        If masIndicatorColumns.Length <> i Then
            ReDim Preserve masIndicatorColumns(i - 1)
            ReDim Preserve masIndicatorColumnsSettings(i - 1)
        End If

        Return i
    End Function

    ''' <summary>
    ''' Fills the caller's arrays with the Field and Memo values of indicator rows enabled for the
    ''' current symbol type. Nothing is cached, so every call runs the query.
    ''' </summary>
    Public Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer Implements IWorld.GetIndicatorColumns

        Dim sMsg As String = String.Empty

        Try

            Dim rsTemp As dao.Recordset
            Dim sSQL As String

            Dim i As Integer = 0

            ' Clear the caller's arrays.
            ReDim asFields(-1)
            ReDim asSettings(-1)

            '**********************
            'GET INDICATOR COLUMNS
            '**********************
            sSQL = "SELECT * From [Columns] WHERE [Class]='I' AND (([" & msSymbolType & "FL] IS NOT NULL AND [" & msSymbolType & "FL] > 0) OR ([" & msSymbolType & "FLEasy] IS NOT NULL AND [" & msSymbolType & "FLEasy] > 0))"
            ' The column names are built from msSymbolType: a type of X tests XFL and XFLEasy, and
            ' a row qualifies when either one is non-null and above zero. GlobalScope is read from
            ' the shared goProfile, not from Me.
            If goProfile.GlobalScope = True Then
                rsTemp = goGlobals.gdbConfig.OpenRecordset(sSQL)
            Else
                rsTemp = goGlobals.gdbProfile.OpenRecordset(sSQL)
            End If

            Try
                Do While (rsTemp.EOF = False)
                    'if array is full, Redim Preserve it with room for more elements.
                    If asFields.Length <= i Then
                        ' Same growth and trimming pattern as LoadIndicatorColumnsVT: nine more
                        ' slots at a time, trimmed to i entries after the loop.
                        ReDim Preserve asFields(asFields.Length + 8)
                        ReDim Preserve asSettings(asFields.Length + 8)
                    End If
                    asFields(i) = CStr(rsTemp.Fields("Field").Value)
                    asSettings(i) = CStr(rsTemp.Fields("Memo").Value)

                    i = i + 1
                    rsTemp.MoveNext()
                Loop
            Finally
                ' Closes the recordset even when reading a field fails; the exception then goes on
                ' to the outer filter.
                rsTemp.Close()
            End Try

            ' With no qualifying rows, the arrays cleared above are already zero-length, so the
            ' method returns 0 and the caller gets empty arrays.
            If asFields.Length <> i Then
                ReDim Preserve asFields(i - 1)
                ReDim Preserve asSettings(i - 1)
            End If

            Return i
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try

    End Function

    ''' <summary>
    ''' Fills aoNames with the upper-cased Column value of every row where either FL field for the
    ''' current symbol type is non-null, including zero values, which the indicator queries leave
    ''' out. Returns the record count, not the loop counter.
    ''' </summary>
    Public Function GetAllConfigColumns(ByRef aoNames As SortedList) As Integer

        Dim sMsg As String = String.Empty

        Try
            Dim rsTemp As dao.Recordset
            Dim sSQL As String
            Dim i As Integer = 0
            Dim nCount As Integer

            sSQL = "SELECT * From [Columns] WHERE [" & msSymbolType & "FL] IS NOT NULL OR [" & msSymbolType & "FLEasy] IS NOT NULL"
            If goProfile.GlobalScope = True Then
                rsTemp = goGlobals.gdbConfig.OpenRecordset(sSQL)
            Else
                rsTemp = goGlobals.gdbProfile.OpenRecordset(sSQL)
            End If
            Try
                ' Moving to the last row first makes RecordCount cover every row, because DAO
                ' counts only the rows it has visited so far. MoveFirst then rewinds the recordset
                ' for the loop.
                rsTemp.MoveLast(0)
                nCount = rsTemp.RecordCount

                ' Capacity is set only when rows exist, so a caller that passes Nothing and
                ' matches no rows gets Nothing back.
                If nCount > 0 Then
                    If aoNames Is Nothing Then
                        aoNames = New SortedList(nCount)
                    Else
                        aoNames.Capacity = nCount
                    End If
                End If

                rsTemp.MoveFirst()
                Do While rsTemp.EOF = False
                    ' Keys run 0, 1, 2 and so on in read order. SortedList.Add throws on a
                    ' duplicate key, so a list passed in must not already hold those integer keys.
                    aoNames.Add(i, CStr(rsTemp.Fields("Column").Value).ToUpper)
                    i += 1
                    rsTemp.MoveNext()
                Loop
            Finally
                rsTemp.Close()
            End Try

            Return nCount

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Serializes an indicator's settings into the XML string that ReadIndicatorColumnSettings
    ''' parses. Booleans are written through ToString, which gives "True" or "False", the form that
    ''' Boolean.Parse reads back.
    ''' </summary>
    Public Shared Function BuildIndicatorColumnSettings(ByVal bStandardLibrary As Boolean, ByVal sProgId As String, ByVal sFormula As String, ByVal sBaseSymbol As String,
                                                        ByVal nNumParameters As Integer, ByVal asParameterName() As String,
                                                        ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single,
                                                        ByVal asParameterString() As String, ByVal bLower As Boolean) As String

        Dim sMsg As String = String.Empty

        Try
            Dim oStream As System.IO.MemoryStream = New System.IO.MemoryStream()
            Dim xmlOmniScript As XmlTextWriter
            xmlOmniScript = New XmlTextWriter(oStream, System.Text.Encoding.UTF8)
            With xmlOmniScript
                ' No WriteStartDocument call is made, so the result starts directly with the
                ' Settings element, for example <Settings progid=".." stdlib="True" formula=".."
                ' baseSymbol=".." lower="False"><Parameters>..</Parameters></Settings>.
                .WriteStartElement("Settings")
                .WriteAttributeString("progid", sProgId)
                .WriteAttributeString("stdlib", bStandardLibrary.ToString)
                .WriteAttributeString("formula", sFormula)
                .WriteAttributeString("baseSymbol", sBaseSymbol)
                .WriteAttributeString("lower", bLower.ToString)
                ' The Parameters child must come after every Settings attribute, because once a
                ' child element is started, later attributes can no longer belong to Settings.
                AddIndicatorParameters(xmlOmniScript, nNumParameters, asParameterName, anParameterType, afParameterSingle, asParameterString)
                .WriteEndElement()
            End With

            ' Flush pushes the writer's buffered text into the stream, and the Seek rewinds it,
            ' because writing leaves the position at the end, where ReadToEnd would return an
            ' empty string.
            xmlOmniScript.Flush()
            Dim oReader As System.IO.StreamReader = New System.IO.StreamReader(oStream)
            oStream.Seek(0, IO.SeekOrigin.Begin)

            Dim sResult As String = oReader.ReadToEnd
            ' Closing the writer also closes the memory stream, so the text must be read before
            ' this line.
            xmlOmniScript.Close()

            oReader.Dispose()

            Return sResult

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Parses a string in the form that BuildIndicatorColumnSettings writes. It returns False for
    ''' an empty input. Output parameters assigned before a failure keep their new values even when
    ''' the method returns False.
    ''' </summary>
    Public Shared Function ReadIndicatorColumnSettings(ByVal sSettings As String, ByRef bStandardLibrary As Boolean, ByRef sProgId As String, ByRef sFormula As String, ByRef sBaseSymbol As String, ByRef nNumParameters As Integer, ByRef asParameterName() As String, ByRef anParameterType() As enuParamType, ByRef afParameterSingle() As Single, ByRef asParameterString() As String, ByRef bLower As Boolean) As Boolean

        '**********************************************************************************
        'Description: Parses the Xml in sSettings and returns parameters
        '
        'Returns:   True if success
        '
        'Arguments: sSettings       The custom settings data for an indicator column
        '           bStandardLibrary    Whether to get parameters from the standard lib or the current folder
        '           sProgId         The ProgId of the Indicator class
        '           sFormula        The full formula of the indicator
        '           sBaseSymbol     The Base Symbol
        '           nNumParameters  Number of parameters passed back
        '           asParameterName Names of the parameters
        '           anParameterType Types of the parameters
        '           afParameterSingle   Values of the parameters if single
        '           asParameterString   Values of the parameters if string
        '           bLower          Low value if low is charted
        '**********************************************************************************
        Dim sMsg As String = String.Empty

        Try
            Dim xmlOmniScript As System.Xml.XmlDocument = New System.Xml.XmlDocument
            Dim xmlNodesParameters As System.Xml.XmlNodeList
            Dim xmlNode As System.Xml.XmlNode
            Dim nCount As Integer

            If ((sSettings Is Nothing) OrElse (sSettings.Length = 0)) Then
                Return False
            End If

            Call xmlOmniScript.LoadXml(sSettings)

            ' Checks that the document holds some content after parsing; malformed XML already
            ' threw in LoadXml and went to the filter.
            If xmlOmniScript.InnerXml.Length <= 0 Then
                Return False
            End If

            xmlNode = xmlOmniScript.SelectSingleNode("/Settings")

            'Get the progid
            sProgId = xmlNode.SelectNodes("@progid")(0).Value
            ' Boolean.Parse accepts only true or false in any letter case, which matches the
            ' ToString output written by BuildIndicatorColumnSettings.
            bStandardLibrary = Boolean.Parse(GetXMLValue(xmlNode, "@stdlib"))
            sFormula = GetXMLValue(xmlNode, "@formula")
            sBaseSymbol = GetXMLValue(xmlNode, "@baseSymbol")
            ' The lower attribute is optional here: when its value is empty, bLower keeps whatever
            ' the caller passed in.
            If GetXMLValue(xmlNode, "@lower").ToString.Length > 0 Then
                bLower = Boolean.Parse(GetXMLValue(xmlNode, "@lower"))
            End If

            'If indicator has parameters
            xmlNodesParameters = xmlNode.SelectNodes("/Settings/Parameters/Parameter")
            ' The XPath is absolute, so it searches from the document root rather than from
            ' xmlNode. The count is zero when there are no Parameter elements.
            nNumParameters = xmlNodesParameters.Count

            'Extract the parameter information
            ReDim asParameterName(nNumParameters - 1)
            ' With zero parameters, ReDim(-1) gives empty arrays. At each index only one of the
            ' two value arrays is filled, and the other keeps its default of 0 or Nothing.
            ReDim anParameterType(nNumParameters - 1)
            ReDim afParameterSingle(nNumParameters - 1)
            ReDim asParameterString(nNumParameters - 1)

            For nCount = 0 To xmlNodesParameters.Count - 1
                asParameterName(nCount) = GetXMLValue(xmlNodesParameters(nCount), "@name")
                ' The type was written as an integer string, so CInt followed by a cast restores
                ' the enum value. Values go through Single.Parse in the current culture, which
                ' matches the Single.ToString used when writing; for example, "14" becomes 14.
                anParameterType(nCount) = CType(CInt(GetXMLValue(xmlNodesParameters(nCount), "@type")), enuParamType)
                If (anParameterType(nCount) = enuParamType.enuParamTypeString) Then
                    asParameterString(nCount) = GetXMLValue(xmlNodesParameters(nCount), "@value")
                Else
                    afParameterSingle(nCount) = Single.Parse(GetXMLValue(xmlNodesParameters(nCount), "@value"))
                End If
            Next

            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies parsed parameter values onto an existing indicator object; the array layout is the
    ''' one that ReadIndicatorColumnSettings fills.
    ''' </summary>
    Public Shared Function CreateIndicatorObject(ByVal oIndicator As EldeLin.CIndicatorBase, ByVal nNumParameters As Integer, ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single, ByVal asParameterString() As String) As EldeLin.CIndicatorBase
        '**********************************************************************************
        'Description: Sets the parameters of the indicator object
        'Returns:   Indicator object
        '
        'Arguments: oIndicator      The indicator object
        '           nNumParameters  Number of parameters
        '           anParameterType Types of the parameters
        '           afParameterSingle   Values of the parameters if single
        '           asParameterString   Values of the parameters if string
        '**********************************************************************************
        Dim sMsg As String = String.Empty

        Try
            'Set the indicator's parameters
            If oIndicator Is Nothing Then
                Return Nothing
            End If

            With oIndicator
                Dim nCount As Integer = 0

                ' The loop runs to the smaller of the indicator's own NumParameters and
                ' nNumParameters, so each array must hold at least that many entries. The
                ' indicator is changed in place and the same object is returned.
                For nCount = 0 To Math.Min(.NumParameters, nNumParameters) - 1
                    ' The type at each index decides which value array is read, the same rule that
                    ' the XML writer and reader follow.
                    If anParameterType(nCount) = enuParamType.enuParamTypeString Then
                        .ParameterValueString(nCount) = asParameterString(nCount)
                    Else
                        .ParameterValue(nCount) = afParameterSingle(nCount)
                    End If
                Next nCount
            End With

            Return oIndicator

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes one Parameters element holding a Parameter element for each index from 0 to
    ''' nNumParameters - 1, so every array must hold at least that many entries. The writer must be
    ''' positioned inside the open Settings element.
    ''' </summary>
    Private Shared Sub AddIndicatorParameters(ByRef xmlOmniScript As XmlTextWriter,
                                              ByVal nNumParameters As Integer, ByVal asParameterName() As String,
                                              ByVal anParameterType() As enuParamType, ByVal afParameterSingle() As Single,
                                              ByVal asParameterString() As String)

        Dim nCount As Integer

        Dim xmlWriter As XmlTextWriter
        xmlWriter = xmlOmniScript

        With xmlWriter
            .WriteStartElement("Parameters")

            For nCount = 0 To nNumParameters - 1
                .WriteStartElement("Parameter")
                .WriteAttributeString("name", asParameterName(nCount))
                ' The enum is stored as its integer value, which ReadIndicatorColumnSettings
                ' converts back with CInt.
                .WriteAttributeString("type", CInt(anParameterType(nCount)).ToString)
                If (anParameterType(nCount) = enuParamType.enuParamTypeString) Then
                    .WriteAttributeString("value", asParameterString(nCount))
                Else
                    ' Single.ToString uses the current culture, so the string parses back
                    ' correctly only under the same culture.
                    .WriteAttributeString("value", afParameterSingle(nCount).ToString)
                End If
                .WriteEndElement()
            Next

            'End parameters
            .WriteEndElement()
        End With

        ' Clears only the local reference; the caller's writer stays open and continues with
        ' Settings.
        xmlWriter = Nothing
    End Sub


    ''' <summary>
    ''' Runs the same indicator query as GetIndicatorColumns but keeps only the upper-cased Column
    ''' values, keyed 0, 1, 2 and so on. Unlike GetAllConfigColumns, it creates the list even when
    ''' no rows match.
    ''' </summary>
    Public Function GetIndicatorNamesFromConfig(ByRef aoColIndicatorNames As SortedList) As Integer

        '**********************************************************************************
        'Description:   Gets list of indicator names from the config or profile database
        '
        'Returns:   Count of indicators
        '
        'Arguments: aoColIndicatorNames - List of indicator names
        '**********************************************************************************
        Dim sMsg As String = String.Empty

        Try
            Dim rsIndicators As dao.Recordset
            Dim sSQL As String
            Dim i As Integer = 0

            If aoColIndicatorNames Is Nothing Then
                aoColIndicatorNames = New SortedList()
            End If

            sSQL = "SELECT * From [Columns] WHERE [Class]='I' AND (([" & msSymbolType & "FL] IS NOT NULL AND [" & msSymbolType & "FL] > 0) OR ([" & msSymbolType & "FLEasy] IS NOT NULL AND [" & msSymbolType & "FLEasy] > 0))"
            If goProfile.GlobalScope = True Then
                rsIndicators = goGlobals.gdbConfig.OpenRecordset(sSQL)
            Else
                rsIndicators = goGlobals.gdbProfile.OpenRecordset(sSQL)
            End If

            Try
                Do While rsIndicators.EOF = False
                    ' SortedList.Add throws on a duplicate key, so a list passed in must not
                    ' already hold these integer keys.
                    aoColIndicatorNames.Add(i, CStr(rsIndicators.Fields("Column").Value).ToUpper)
                    i += 1
                    rsIndicators.MoveNext()
                Loop

            Finally
                rsIndicators.Close()
            End Try

            Return i

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)

        End Try

    End Function
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function IsSymbolsListEditable() As Boolean Implements EldeLin.IWorld.IsSymbolsListEditable

        Dim sMsg As String = String.Empty

        Try
            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function
    ''' <summary>
    ''' Finds the period in goVote that matches the given periodicity and compression and returns
    ''' its base periodicity, base compression and parameter string through the ByRef arguments.
    ''' </summary>
    Public Shared Sub GetBasePeriodicity(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                                   ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short,
                                   ByRef sParameters As String)

        Dim sMsg As String = String.Empty
        Dim oPeriod As CPeriod

        Try
            ' Defaults of daily, compression 1 and an empty string are set first, so they are what
            ' the caller gets when goVote is Nothing or no period matches.
            sParameters = String.Empty
            nBasePeriodicity = enuPeriodicity.enuPeriodDaily
            nBaseCompression = 1

            If goVote Is Nothing Then Exit Sub

            Dim i As Integer

            'Look up the period by periodicity and compression.
            For i = 0 To goVote.NumPeriods - 1
                ' A linear search by index in which the first matching period wins.
                If nPeriodicity = goVote(i).Periodicity AndAlso nCompression = goVote(i).Compression Then
                    oPeriod = goVote(i)
                    Exit For
                End If
            Next

            If oPeriod Is Nothing Then
                Exit Sub
            End If

            'Return the base periodicity and parameters.
            If (CInt(oPeriod.BasePeriodicity) = 0) Then
                ' A stored base periodicity of 0 is reported as minutes with compression 1, so a
                ' match whose BasePeriodicity is 0 returns minutes and 1 whatever its
                ' BaseCompression holds.
                nBasePeriodicity = enuPeriodicity.enuPeriodMinutes
                nBaseCompression = 1
            Else
                nBasePeriodicity = oPeriod.BasePeriodicity
                nBaseCompression = oPeriod.BaseCompression
            End If

            sParameters = oPeriod.Parameters

        Catch exExcept As System.Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(exExcept, Err.Number, Err.Description, exExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' An instance wrapper that lets callers holding a CProfile object reach the shared GetPeriod.
    ''' </summary>
    <Obsolete("Use static period of CProfile directly. This method is only used from VB60!")>
    Public Function GetPeriodVB6(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim sMsg As String = String.Empty

        Try
            Return GetPeriod(nPeriodicity, nCompression)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Without goVote, a new CPeriod is built on every call with a daily base, compression 1 and
    ''' empty parameters, the same defaults that GetBasePeriodicity returns. Otherwise the lookup is
    ''' left to the goVote indexer.
    ''' </summary>
    Public Shared Function GetPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim sMsg As String = String.Empty

        Try
            If (goVote Is Nothing) Then
                Return New CPeriod(nPeriodicity, nCompression, enuPeriodicity.enuPeriodDaily, 1, String.Empty)
            End If

            Return goVote(nPeriodicity, nCompression)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no data server is set; otherwise it returns the server's PCLoadedEx
    ''' answer for this periodicity and compression.
    ''' </summary>
    Public Shared Function PeriodExists(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        Dim sMsg As String = String.Empty

        Try
            If goIDataServer Is Nothing Then
                Return False
            End If

            Return goIDataServer.PCLoadedEx(nPeriodicity, nCompression)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Description of the period that GetPeriod yields, so it also works when goVote is
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetPeriodDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Dim sMsg As String = String.Empty

        Try
            Return GetPeriod(nPeriodicity, nCompression).Description

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Tells whether one scan, or with an empty id any scan in the profile, is marked as dynamic.
    ''' </summary>
    Public Function IsDynamicScan(ByVal sProfileScanId As String) As Boolean
        Dim sMsg As String = String.Empty

        Try
            ' Dynamic scans only exist in EOD profiles.
            If (IsRTProfile = True) OrElse (mnProfileType <> enuProfileType.enuStocks) Then
                Return False
            End If

            ' Nothing and an empty string are treated differently: Nothing means no scan, while an
            ' empty string asks about every scan list.
            If (sProfileScanId Is Nothing) Then
                Return False
            ElseIf (sProfileScanId = String.Empty) Then 'Is profile at least using dynamic scans?
                ' Calls itself with each list's Id and returns True on the first dynamic one. If
                ' none is dynamic, control reaches the end of the function, which returns the
                ' Boolean default of False.
                Dim dataProfileScans As IList(Of ILanraFenList) = goLanraFen.GetLanraFenLists(True)
                For Each dataProfileScan As ILanraFenList In dataProfileScans
                    If (Me.IsDynamicScan(dataProfileScan.Id)) Then
                        Return True
                    End If
                Next
            Else
                ' Reads the scan id key from the DynamicScans section of the profile settings,
                ' with False as the default.
                Return moIni.LoadData("DynamicScans", sProfileScanId, False)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            'Bug 17.0-4346: Sending the Native Exception Stack alongwith the VB-style Stack provided by ex.StackTrace
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

End Class
