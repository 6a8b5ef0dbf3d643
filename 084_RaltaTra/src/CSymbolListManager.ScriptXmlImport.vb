' Turns XML into criteria rules and symbol lists, and writes a symbol list back out as an
' OmniScript XML string. Both import paths follow the same steps: read the whole file, check it
' with IsValidOmniScanXML, pass its first SymbolList child to CreateListFromXML, give the list a
' fresh ID and SQL text, store it with AddListToDB, and only then add it to the folder.
' CreateCriteriaRuleFromXML reads one rule element through the private GetXMLValue and can check
' the rule's name against the shared CCriteriaRuleLibrary instance. CreateOmniScript writes into a
' MemoryStream through one XmlTextWriter, and its helpers add the child sections in a fixed order
' before the string is read back.
Imports System.Xml
Imports System.IO
Imports EldeLin
Imports OSUtility.modXmlUtils
Imports OSUtility.modUtility
Imports OSUtility.modDBUtils
Imports System.Text
Imports OSUtility
Imports System.Runtime.InteropServices

Partial Class CSymbolListManager

    Public Function CreateCriteriaRuleFromXML(ByVal oXmlElement As XmlNode, ByVal bValidateNamedRules As Boolean) As CCriteriaRule
        Dim sNativeStack As String = String.Empty

        Try
            Dim oCriteriaRule As CCriteriaRule = Nothing
            Dim eType As enuCriteriaRuleType
            Dim dblLowValue, dblHighValue As Decimal
            Dim sField As String
            Dim sFieldDisplay As String
            Dim bUsePercent As Boolean
            Dim sTemp As String
            Dim eDirection As EldeLin.CysaTro.enuMSDirection
            Dim ePower As EldeLin.enuPatternPower
            Dim eTerm As EldeLin.CysaTro.enuMSTerm
            Dim nBarsBack As Short

            Dim nDx As Integer
            Dim ePatterns() As CPatternSettings
            Dim oPatternNodeList As XmlNodeList
            Dim oSubPatternNodeList As XmlNodeList
            Dim oSubPattern As CSubPatternSettings
            Dim oPattern As XmlNode

            ' The attribute text is converted to the enum implicitly, so the XML must hold the
            ' enum's numeric value rather than its name.
            eType = GetXMLValue(oXmlElement, "@type")
            Select Case eType
                Case enuCriteriaRuleType.enuFundamentalFormula
                    oCriteriaRule = New CCriteriaRule("")
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalFormula
                    oCriteriaRule.SQLText = oXmlElement.InnerText
                    oCriteriaRule.RuleText = oXmlElement.InnerText
                    ' IIf evaluates both branches, so GetXMLValue runs up to three times. A @count
                    ' of "25" gives 25, while "abc" or a missing attribute gives 0.
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    ' Fundamental rules ignore any periodicity in the XML and are always fixed to
                    ' daily bars with compression 1.
                    oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))

                Case enuCriteriaRuleType.enuTechnicalFormula
                    oCriteriaRule = New CCriteriaRule("")
                    oCriteriaRule.SQLText = oXmlElement.InnerText
                    oCriteriaRule.RuleText = oXmlElement.InnerText
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    sTemp = GetXMLValue(oXmlElement, "@periodicity")
                    If sTemp <> String.Empty Then
                        ' When @periodicity is present, @compression must also parse as a Short.
                        ' Short.Parse throws if @compression is empty or not numeric, and the
                        ' exception then goes to the Catch filter below.
                        oCriteriaRule.Timeframe = New CPeriod(CType(CInt(Integer.Parse(sTemp)), EldeLin.enuPeriodicity), Short.Parse(GetXMLValue(oXmlElement, "@compression")))
                    Else
                        oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))
                    End If
                    sTemp = GetXMLValue(oXmlElement, "@currentSessionOnly")
                    If sTemp <> String.Empty Then
                        ' Integer.Parse throws on text that is not an integer. A missing attribute
                        ' skips the parse entirely and takes the False default below.
                        oCriteriaRule.UseCurrentSessionOnly = TIIf(Integer.Parse(sTemp) = 0, False, True)
                    Else
                        oCriteriaRule.UseCurrentSessionOnly = False
                    End If
                    sTemp = GetXMLValue(oXmlElement, "@tradingSession")
                    If sTemp <> String.Empty Then
                        ' The parsed integer is cast straight to the enum without a range check. A
                        ' missing attribute falls back to enuRTH.
                        oCriteriaRule.TradingSession = CType(CInt(Integer.Parse(sTemp)), EldeLin.enuTradingSession)
                    Else
                        oCriteriaRule.TradingSession = EldeLin.enuTradingSession.enuRTH
                    End If
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)

                Case enuCriteriaRuleType.enuPattern
                    'get the pattern based criteria and build the criteria string
                    oPatternNodeList = oXmlElement.SelectNodes("Patterns/Pattern")
                    ' nDx walks ePatterns in the same order as the Pattern nodes, so each array
                    ' slot lines up with its node.
                    nDx = 0
                    eDirection = CType(StringToIntegerUS(GetXMLValue(oXmlElement, "@direction")), EldeLin.CysaTro.enuMSDirection)
                    ePower = CType(StringToIntegerUS(GetXMLValue(oXmlElement, "@strength")), enuPatternPower)
                    eTerm = CType(StringToIntegerUS(GetXMLValue(oXmlElement, "@term")), EldeLin.CysaTro.enuMSTerm)
                    nBarsBack = CShort(StringToIntegerUS(GetXMLValue(oXmlElement, "@barsBack")))
                    ' With zero Pattern nodes this ReDim gives an empty array of length 0, so the
                    ' loop is skipped and the rule is built with no patterns.
                    ReDim ePatterns(oPatternNodeList.Count - 1)
                    For Each oPattern In oPatternNodeList

                        ePatterns(nDx) = New CPatternSettings
                        ' Here and at the sub-pattern name, the module's GetXMLValue is named
                        ' explicitly. Unqualified calls elsewhere resolve to the private class
                        ' member, because class members take precedence over imported module
                        ' members.
                        ePatterns(nDx).sName = modXmlUtils.GetXMLValue(oPattern, "@name")
                        ePatterns(nDx).nId = CShort(StringToIntegerUS(GetXMLValue(oPattern, "@id")))

                        'Adding Subpatterns to Patterns collection
                        oSubPatternNodeList = oPattern.SelectNodes("SubPattern")
                        For Each oSubPatternNode As XmlNode In oSubPatternNodeList
                            oSubPattern = New CSubPatternSettings
                            oSubPattern.Name = modXmlUtils.GetXMLValue(oSubPatternNode, "@name")
                            oSubPattern.Id = CShort(StringToIntegerUS(GetXMLValue(oSubPatternNode, "@id")))
                            ' Sub-patterns are keyed by their @name in the pattern's
                            ' colSubPatterns collection.
                            ePatterns(nDx).colSubPatterns.Add(oSubPattern.Name, oSubPattern)
                        Next

                        nDx += 1
                    Next
                    ' The pattern constructor takes the direction, strength, term and bars-back
                    ' values read above, together with the finished ePatterns array.
                    oCriteriaRule = New CCriteriaRule(eDirection, ePower, eTerm, nBarsBack, ePatterns)
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuPattern
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    ' The timeframe, session and count handling below repeats the
                    ' technical-formula branch, including the requirement that @compression be
                    ' valid whenever @periodicity is set.
                    sTemp = GetXMLValue(oXmlElement, "@periodicity")
                    If sTemp <> String.Empty Then
                        oCriteriaRule.Timeframe = New CPeriod(CType(CInt(Integer.Parse(sTemp)), EldeLin.enuPeriodicity), Short.Parse(GetXMLValue(oXmlElement, "@compression")))
                    Else
                        oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))
                    End If
                    sTemp = GetXMLValue(oXmlElement, "@currentSessionOnly")
                    If sTemp <> String.Empty Then
                        oCriteriaRule.UseCurrentSessionOnly = TIIf(Integer.Parse(sTemp) = 0, False, True)
                    Else
                        oCriteriaRule.UseCurrentSessionOnly = False
                    End If
                    sTemp = GetXMLValue(oXmlElement, "@tradingSession")
                    If sTemp <> String.Empty Then
                        oCriteriaRule.TradingSession = CType(CInt(Integer.Parse(sTemp)), EldeLin.enuTradingSession)
                    Else
                        oCriteriaRule.TradingSession = EldeLin.enuTradingSession.enuRTH
                    End If
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)

                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    ' A non-numeric bound is replaced by "0" before conversion, so
                    ' upperValue="abc" becomes 0 instead of throwing.
                    dblHighValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
                    dblLowValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
                    ' Only the exact text "1" turns percent mode on. Values such as "true" or
                    ' "yes" leave it off.
                    bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
                    sField = GetXMLValue(oXmlElement, "@field")
                    sFieldDisplay = GetXMLValue(oXmlElement, "@fieldDisplay")
                    ' When no display name is given, the raw field name is shown instead.
                    If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                    oCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dblHighValue, dblLowValue, bUsePercent)
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)
                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    dblLowValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@lowerValue")), GetXMLValue(oXmlElement, "@lowerValue"), "0"))
                    sField = GetXMLValue(oXmlElement, "@field")
                    sFieldDisplay = GetXMLValue(oXmlElement, "@fieldDisplay")
                    bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
                    If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                    ' The same single-value constructor is used here with False and on the
                    ' upper-only branch with True. That flag alone tells the two one-sided ranges
                    ' apart.
                    oCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dblLowValue, False, bUsePercent)
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)

                ' This branch reads no @count and sets no SymbolCount, so the rule keeps whatever
                ' value its constructor gives.
                Case enuCriteriaRuleType.enuFundamentalField
                    sField = GetXMLValue(oXmlElement, "@field")
                    sFieldDisplay = GetXMLValue(oXmlElement, "@fieldDisplay")
                    If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                    oCriteriaRule = New CCriteriaRule(sField, sFieldDisplay)
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))

                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    dblHighValue = StringToDecimalUS(TIIf(IsNumeric(GetXMLValue(oXmlElement, "@upperValue")), GetXMLValue(oXmlElement, "@upperValue"), "0"))
                    sField = GetXMLValue(oXmlElement, "@field")
                    sFieldDisplay = GetXMLValue(oXmlElement, "@fieldDisplay")
                    bUsePercent = Convert.ToBoolean(IIf(GetXMLValue(oXmlElement, "@usePercent") = "1", True, False))
                    If sFieldDisplay.Length = 0 Then sFieldDisplay = sField
                    oCriteriaRule = New CCriteriaRule(sField, sFieldDisplay, dblHighValue, True, bUsePercent)
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    oCriteriaRule.Description = GetXMLValue(oXmlElement, "@desc")
                    oCriteriaRule.Symbol = GetXMLValue(oXmlElement, "@symbol")
                    oCriteriaRule.Timeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, CShort(1))
                    oCriteriaRule.SymbolCount = IIf(IsNumeric(GetXMLValue(oXmlElement, "@count")), GetXMLValue(oXmlElement, "@count"), 0)

                ' No rule is built for a blank type, so the method returns Nothing. The same
                ' happens for any type value that none of the cases match.
                Case enuCriteriaRuleType.enuBlank

            End Select

            'Add the rule name here
            If Not oCriteriaRule Is Nothing Then
                ' The name is applied after construction for every rule type. ValidateCriteriaName
                ' may then clear it again.
                oCriteriaRule.Name = GetXMLValue(oXmlElement, "@name")
                If bValidateNamedRules Then ValidateCriteriaName(oCriteriaRule)
            End If

            ' If an exception is caught before this line runs, the function name is never assigned
            ' and the method returns Nothing.
            CreateCriteriaRuleFromXML = oCriteriaRule

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' The Catch runs only when FilterNativeException returns True. The error is logged and
            ' not rethrown, so callers see a Nothing result.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE " & _
                     "EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function

    Private Function GetXMLValue(ByVal nodXmlNode As XmlNode, ByVal sXPath As String) As String
        For Each oNode As XmlNode In nodXmlNode.SelectNodes(sXPath)
            GetXMLValue = oNode.Value
            Exit Function
        Next
        GetXMLValue = ""
    End Function

    'Check if the saved rule name is associated with the same rule
    'If not, clear out the name, otherwise save it to use it
    Private Sub ValidateCriteriaName(ByVal oCriteriaRule As CCriteriaRule)
        ' A named rule that is not yet in the library is added to it. If a rule with the same name
        ' already exists but its RuleText differs (compared ignoring case), the imported rule's
        ' name is cleared so it does not take over the saved name. For example, saved "close > 10"
        ' against imported "Close > 10" keeps the name.
        Dim sName As String, oExistingCriteria As CCriteriaRule

        sName = oCriteriaRule.Name
        ' The lookup runs even for an empty name, but its result is used only when the name has
        ' text.
        oExistingCriteria = CCriteriaRuleLibrary.GetInstance.GetRuleByName(sName)
        If sName.Length <> 0 Then
            If oExistingCriteria Is Nothing Then
                CCriteriaRuleLibrary.GetInstance.AddSavedRule(sName, oCriteriaRule)
            Else 'If there is a saved rule then check if it's the same rule
                If String.Compare(oCriteriaRule.RuleText, oExistingCriteria.RuleText, True) <> 0 Then
                    oCriteriaRule.Name = ""
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Serializes a list's settings, starting lists, rules, optional sort rule and static symbols
    ''' under an OmniScript root element. The result is returned as a string. Returns Nothing if an
    ''' exception is caught and logged.
    ''' </summary>
    Public Shared Function CreateOmniScript(ByVal oSymbolList As CSymbolList, ByVal bIncludeStartDoc As Boolean) As String
        Dim sNativeStack As String = String.Empty

        Try

            Dim oMemoryStream As New MemoryStream
            ' The writer encodes to UTF-8 inside the MemoryStream. The StreamReader below decodes
            ' the same bytes back into a string.
            Dim oXmlStream As New XmlTextWriter(oMemoryStream, Encoding.UTF8)

            With oXmlStream
                ' Passing False produces a bare OmniScript element with no XML declaration.
                If bIncludeStartDoc Then .WriteStartDocument()

                'Symbol List properties
                .WriteStartElement("OmniScript")
                .WriteAttributeString("name", oSymbolList.ListName)
                .WriteAttributeString("id", oSymbolList.ListID)
                .WriteAttributeString("updateInterval", NumericToUS(oSymbolList.UpdateInterval))
                .WriteAttributeString("updatePeriodically", TIIf(oSymbolList.UpdatePeriodically, "1", "0"))
                .WriteAttributeString("sortOrder", oSymbolList.SortOrder)
                .WriteAttributeString("topMembers", NumericToUS(oSymbolList.TopSymbolsCount))


                'Starting Population lists
                AddStartListXML(oSymbolList.StartLists, oXmlStream)


                'Add rules
                AddCriteriaRuleXML(oSymbolList.CriteriaRules, oXmlStream)


                'Add sort
                If Not oSymbolList.SortCriteria Is Nothing Then
                    AddSortCriteriaXML(oSymbolList.SortCriteria, oXmlStream)
                End If

                'Static symbols
                .WriteStartElement("StaticSymbols")
                For Each sSymbol As String In oSymbolList.StaticSymbols
                    .WriteStartElement("StaticSymbol")
                    .WriteAttributeString("symbol", sSymbol)
                    .WriteEndElement() 'StaticSymbol Element
                Next
                .WriteEndElement() 'StaticSymbols Element

                ' This closes the OmniScript root element opened above.
                .WriteEndElement() 'SymbolList Element

                If bIncludeStartDoc Then .WriteEndDocument()

            End With

            ' Flush pushes buffered output into the MemoryStream. Without it, reading back could
            ' miss the end of the document.
            oXmlStream.Flush()
            Dim oReader As New StreamReader(oMemoryStream)
            ' Writing left the stream position at the end, so it must be rewound before ReadToEnd
            ' can see any data.
            oMemoryStream.Seek(0, SeekOrigin.Begin)
            Dim sXML As String = oReader.ReadToEnd()
            ' The writer is closed only after the text has been read, because closing it also
            ' closes the MemoryStream underneath.
            oXmlStream.Close()

            CreateOmniScript = sXML

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE " & _
                     "EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Writes one StartList element per list, with its ID and name.
    ''' </summary>
    Private Shared Sub AddStartListXML(ByVal oStartLists As CSymbolListCollection, ByRef xmlOmniScript As System.Xml.XmlTextWriter)
        Dim oStartList As CSymbolList

        With xmlOmniScript
            'Starting Population lists
            .WriteStartElement("StartLists")
            For Each oStartList In oStartLists
                .WriteStartElement("StartList")
                .WriteAttributeString("listID", oStartList.ListID)
                .WriteAttributeString("listName", oStartList.ListName)
                If oStartList.IsStatic Then
                    ' This also updates the list object itself. A static list with no profile
                    ' takes the current goProfile's name, or an empty string when there is no
                    ' current profile. For example, an empty Profile under a profile named
                    ' "Default" becomes "Default" both in memory and in the XML.
                    oStartList.Profile = If(oStartList.Profile <> String.Empty, oStartList.Profile, If(goProfile Is Nothing, String.Empty, goProfile.Name))
                    .WriteAttributeString("profile", oStartList.Profile)
                End If
                .WriteEndElement() 'StartList Element
            Next
            .WriteEndElement() 'StartLists Element
        End With

    End Sub

    ''' <summary>
    ''' Blank rules are skipped. Every other rule's Script is inserted as raw markup.
    ''' </summary>
    Private Shared Sub AddCriteriaRuleXML(ByVal oCriteriaRules As CCriteriaRuleCollection, ByRef xmlOmniScript As System.Xml.XmlTextWriter)
        Dim oCriteriaRule As CCriteriaRule

        With xmlOmniScript
            .WriteStartElement("CriteriaRules")

            For Each oCriteriaRule In oCriteriaRules
                If Not oCriteriaRule.IsBlankRule Then
                    'Add the criteria
                    .WriteRaw(oCriteriaRule.Script)
                End If
            Next

            ' This closes the CriteriaRules element.
            .WriteEndElement() 'Rules Element
        End With

    End Sub

    ''' <summary>
    ''' Wraps the single sort rule's raw Script in a SortCriterias element. CreateOmniScript calls
    ''' this only when a sort rule exists.
    ''' </summary>
    Private Shared Sub AddSortCriteriaXML(ByVal oSortCriteria As CCriteriaRule, ByRef xmlOmniScript As System.Xml.XmlTextWriter)
        With xmlOmniScript
            .WriteStartElement("SortCriterias")

            .WriteRaw(oSortCriteria.Script)

            .WriteEndElement() 'SortCriterias Element
        End With

    End Sub

    ''' <summary>
    ''' Interactive import: the user picks a file in a dialog, the first SymbolList in it becomes a
    ''' new list stored in the database, and that list is added to oFolder. Cancelling the dialog
    ''' returns Nothing without a message. Each failure shows a message box and also returns
    ''' Nothing.
    ''' </summary>
    Public Function ImportSymbolList(ByRef oFolder As CSymbolListFolder) As CSymbolList
        Dim oScanNode As XmlNode = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            Dim sFileName As String = ""
            Dim sFileText As String = ""
            Dim sMissingLists As String = ""

            If GetOpenFileName(sFileName, GetOmniScanApplicationDataPath) Then
                'Read file into the XmlDocument Object
                Dim sReader As New StreamReader(sFileName)
                sFileText = sReader.ReadToEnd()

                sReader.Close()

                ' oScanNode comes back as the /OmniScan root node. It is only meaningful when the
                ' check passes.
                If Not IsValidOmniScanXML(sFileText, oScanNode) Then
                    NSMsgBox(TL("Error importing OmniScan List: Invalid OmniScan XML definition"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "OmniScan Import")
                    Return Nothing
                End If

                'Construct Scan from XML
                If oScanNode.SelectNodes("SymbolList").Count > 0 Then
                    ' Only the first SymbolList child is imported, even if the file contains more
                    ' than one.
                    Dim oListNode As XmlNode = oScanNode.SelectSingleNode("SymbolList")
                    Dim oList As CSymbolList = CreateListFromXML(oListNode, sMissingLists, False)

                    If Not oList Is Nothing Then
                        oList.FolderID = oFolder.FolderID
                        ' The ID from the file is replaced by a freshly generated one. The list
                        ' becomes its own parent, and its SQL text must be built after this line
                        ' because it embeds the new ID.
                        oList.ListID = Convert.ToString(GetNewID(True, EldeLin.ILanraFenList.enuListType.enuOmniVest))
                        oList.ParentListID = oList.ListID
                        ' For example, ID 1234 gives "([Symbols].[Symbol] IN (SELECT [Symbol] FROM
                        ' [ScanSymbols] WHERE [ScanId]=1234))". This restricts the list to the
                        ' symbols stored for this scan.
                        oList.SQLText = "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & oList.ListID & "))"
                        oList.IsAnalyzed = True

                        'Add List to the database
                        If AddListToDB(oList) Then

                            'Add List to the Folder
                            oFolder.Lists.AddList(oList)
                        Else
                            NSMsgBox(TL("The imported List could not be added to the database."), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "OmniScan Import")
                            Return Nothing
                        End If

                        'Notify the user of missing "Starting Population" lists
                        If sMissingLists.Length > 0 Then
                            NSMsgBox(TL("Unable to load all of the Starting Population lists.  The following lists were" & vbNewLine & _
                                    "not loaded from the imported file definition:" & vbNewLine & _
                                    sMissingLists & vbNewLine & vbNewLine & _
                                    "These Starting Population lists can be added manually, if available."), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "OmniScan Import")
                        End If

                        Return oList
                    Else
                        ' After this message the method falls through and returns Nothing.
                        NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "could not be imported correctly."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan Import")
                    End If
                Else
                    NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "does not contain a valid List to import."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan Import")
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE " & _
                     "EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function

    Public Function ImportScanFromFile(oFolder As CSymbolListFolder, sFileName As String, bSelectInProfile As Boolean) As CSymbolList
        Dim oScanNode As XmlNode = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            Dim sFileText As String = ""
            Dim sMissingLists As String = ""

            'Read file into the XmlDocument Object
            Dim sReader As New StreamReader(sFileName)
            sFileText = sReader.ReadToEnd()

            sReader.Close()

            If Not IsValidOmniScanXML(sFileText, oScanNode) Then
                NSMsgBox(TL("Error importing OmniScan List: Invalid OmniScan XML definition"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "OmniScan Import")
                Return Nothing
            End If

            'Construct Scan from XML
            If oScanNode.SelectNodes("SymbolList").Count > 0 Then
                Dim oListNode As XmlNode = oScanNode.SelectSingleNode("SymbolList")
                'Use scan name from file to block duplicate scan creation during file import
                Dim sName As String = GetXMLValue(oListNode, "@listName")
                ' A duplicate name is only logged, with no message box. The method returns Nothing
                ' before any list is built.
                If FindListByName(sName) IsNot Nothing Then
                    EldeLin.modOTError.Log("{0}: OmniScan scan not imported, a scan with the same name already exists.", sName)
                    Return Nothing
                End If

                Dim oList As CSymbolList = CreateListFromXML(oListNode, sMissingLists, False)

                If Not oList Is Nothing Then
                    oList.FolderID = oFolder.FolderID
                    oList.ListID = Convert.ToString(GetNewID(True, EldeLin.ILanraFenList.enuListType.enuOmniVest))
                    oList.ParentListID = oList.ListID
                    oList.SQLText = "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & oList.ListID & "))"
                    oList.IsAnalyzed = bSelectInProfile
                    ' LastCalculated gets a fixed tick value rather than the current time, while
                    ' LastEdited below records now.
                    oList.LastCalculated = New DateTime(599266080000000000)
                    oList.LastEdited = DateTime.Now

                    'Add List to the database
                    If AddListToDB(oList) Then

                        'Add List to the Folder
                        oFolder.Lists.AddList(oList)
                    Else
                        NSMsgBox(TL("The imported List could not be added to the database."), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "OmniScan Import")
                        Return Nothing
                    End If

                    'Notify the user of missing "Starting Population" lists
                    If sMissingLists.Length > 0 Then
                        NSMsgBox(TL("Unable to load all of the Starting Population lists.  The following lists were" & vbNewLine & _
                                "not loaded from the imported file definition:" & vbNewLine & _
                                sMissingLists & vbNewLine & vbNewLine & _
                                "These Starting Population lists can be added manually, if available."), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "OmniScan Import")
                    End If

                    Return oList
                Else
                    NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "could not be imported correctly."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan Import")
                End If
            Else
                NSMsgBox(TL("The file '" & sFileName & "'" & vbNewLine & "does not contain a valid List to import."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan Import")
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE " & _
                     "EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows an open dialog filtered to .otl files and starting in sDefaultPath. sFileName is set
    ''' only when the user clicks OK.
    ''' </summary>
    Private Function GetOpenFileName(ByRef sFileName As String, ByVal sDefaultPath As String) As Boolean
        Dim dlgOpenFile As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()

        With dlgOpenFile

            .InitialDirectory = sDefaultPath
            .AddExtension = True
            .DefaultExt = "otl"
            .Title = "OmniScan List Export"
            .Filter = "OmniTrader Symbol List files (*.otl)|*.otl"

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                sFileName = .FileName
            End If

        End With
        dlgOpenFile = Nothing


        ' The result depends only on whether sFileName has text. Callers pass an empty string, so
        ' a cancelled dialog returns False.
        GetOpenFileName = sFileName.Length > 0

    End Function

    ''' <summary>
    ''' Returns True only when the text starts with "&lt;?xml" or "&lt;OmniScan", parses as XML, and
    ''' has a root element named OmniScan. On success that root is handed back through
    ''' oOmniScanNode.
    ''' </summary>
    Private Function IsValidOmniScanXML(ByVal sXMLText As String, ByRef oOmniScanNode As XmlNode) As Boolean

        Dim oXMLDoc As New XmlDocument
        ' With no resolver, LoadXml does not fetch external resources such as DTDs that the file
        ' refers to.
        oXMLDoc.XmlResolver = Nothing

        ' Text that fails this prefix test, such as text with leading whitespace before
        ' "<OmniScan", is never parsed. oOmniScanNode then keeps the Nothing passed in, and the
        ' method returns False.
        If sXMLText.Length > 0 AndAlso (sXMLText.StartsWith("<?xml") Or sXMLText.StartsWith("<OmniScan")) Then

            Try
                'Load the XDoc with the XML content
                oXMLDoc.LoadXml(sXMLText)
                'Get the root node or throw the exception
                oOmniScanNode = oXMLDoc.SelectSingleNode("/OmniScan")
            Catch
                ' Any parse error counts as invalid XML, and no exception reaches the caller.
                oOmniScanNode = Nothing
                Return False
            End Try


        End If

        ' The returned node still references its owner document, so releasing this variable does
        ' not free the document.
        oXMLDoc = Nothing

        IsValidOmniScanXML = Not oOmniScanNode Is Nothing
    End Function


End Class
