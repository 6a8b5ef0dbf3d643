''' <summary>
''' The translation of a script into the VB.NET module the IDE compiles (CParser.Parse), with the callbacks the IDE
''' hands it: function names and signatures of the script language, constants and keywords.
''' </summary>
Public Class ParserTests

    Private Const PROC As String = "Public Function MyInd(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()"

    ''' <summary>The language as the callbacks see it: AVG is Average(Single(), Integer) As Single().</summary>
    Private Shared Function Translate(ByVal sName As String, ByVal bLong As Boolean) As String
        Return If(StrComp(sName, "AVG", CompareMethod.Text) = 0, "Average", sName)
    End Function

    Private Shared Function ArgType(ByVal sPath As String, ByVal sFunc As String, ByVal nArgs As Integer, ByVal bLink As Boolean,
                                    ByRef aoTypes() As Type, ByRef oReturn As Type, ByRef bFound As Boolean) As Boolean
        If StrComp(sFunc, "Average", CompareMethod.Text) <> 0 OrElse nArgs <> 2 Then Return False
        bFound = True
        aoTypes = {GetType(Single()), GetType(Integer)}
        oReturn = GetType(Single())
        Return True
    End Function

    Private Shared Function NoArgType(ByVal sPath As String, ByVal sFunc As String, ByVal nArgs As Integer, ByVal bLink As Boolean,
                                      ByRef aoTypes() As Type, ByRef oReturn As Type, ByRef bFound As Boolean) As Boolean
        Return False
    End Function

    Private Shared Function IsConstant(ByVal sToken As String, ByRef oType As Type) As Boolean
        Return False
    End Function

    Private Shared Function IsNetKeyword(ByVal sToken As String) As Boolean
        Return StrComp(sToken, "Dim", CompareMethod.Text) = 0
    End Function

    Private Shared Function IsLanguageKeyword(ByVal sToken As String) As Boolean
        Return StrComp(sToken, "Average", CompareMethod.Text) = 0 OrElse StrComp(sToken, "AVG", CompareMethod.Text) = 0
    End Function

    Friend Shared Function Parse(ByVal sScript As String, ByVal oStatus As CParseStatus) As String
        Dim colLines As SortedList(Of Integer, Integer) = Nothing
        Return CParser.Parse("_modMyInd", "MyInd.txt", sScript, "0", "NumRec-1", False, PROC, "MyInd", "ByVal afParam() As Single",
                             ", ByVal _bPlotFlag As Boolean", True, GetType(Single()), True, oStatus, colLines,
                             AddressOf Translate, AddressOf ArgType, AddressOf NoArgType, AddressOf IsConstant,
                             AddressOf IsNetKeyword, AddressOf IsLanguageKeyword)
    End Function

    <Fact>
    Public Sub ScriptBecomesAPerBarModuleWithParameterWrapper()
        Dim oStatus As New CParseStatus()
        Dim sCode As String = Parse("#Indicator" & vbCrLf & "#Param ""Weight"", 2" & vbCrLf & "Return (C * Weight + C[1]) / (Weight + 1)" & vbCrLf, oStatus)

        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("Public Module _modMyInd", sCode)
        Assert.Contains("Public Function MyInd(ByVal Weight As Single) As Single()", sCode)
        Assert.Contains("oPlottable.PARAM(0, ""Weight"", 2)", sCode)
        Assert.Contains("Dim Weight                           As Single = afParam(0)", sCode)
        Assert.Contains("For Bar = 0 To NumRec-1", sCode)
        ' The bar offset becomes an index at Bar - 1, guarded on the first bar.
        Assert.Contains("If Bar - 1 >= 0 Then afReturn(Bar) = (Close(Bar) * Weight + Close(Bar - 1)) / (Weight + 1)", sCode)
    End Sub

    <Fact>
    Public Sub OperatorsKeepTheScriptsGrouping()
        Dim oStatus As New CParseStatus()
        Dim sCode As String = Parse("#Indicator" & vbCrLf & "Return (C - O) * 2 - (H - L) / (2 + V)" & vbCrLf, oStatus)

        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("afReturn(Bar) = (Close(Bar) - Open(Bar)) * 2 - (High(Bar) - Low(Bar)) / (2 + Volume(Bar))", sCode)
    End Sub

    <Fact>
    Public Sub ShortFunctionNameIsTranslatedAndItsSeriesResultIndexedAtBar()
        Dim oStatus As New CParseStatus()
        Dim sCode As String = Parse("#Indicator" & vbCrLf & "Return C - AVG(C, 5)" & vbCrLf, oStatus)

        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        ' The series is worked out once, before the loop, into a temporary array read at each bar.
        Assert.Contains("afAVERAGE_1 = Average(Close, 5)", sCode)
        Assert.Contains("afReturn(Bar) = Close(Bar) - afAVERAGE_1(Bar)", sCode)
        Assert.DoesNotContain("AVG(", sCode)
    End Sub

    <Fact>
    Public Sub ConditionsAndNotKeepTheirMeaning()
        Dim oStatus As New CParseStatus()
        Dim sCode As String = Parse("#Indicator" & vbCrLf & "Dim f As Single" & vbCrLf & "If Not (C > O) AndAlso C[2] < L Then" & vbCrLf &
                                    "    f = 1" & vbCrLf & "End If" & vbCrLf & "Return f" & vbCrLf, oStatus)

        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("If Bar - 2 >= 0 Then", sCode)
        Assert.Contains("If Not Close(Bar) > Open(Bar) AndAlso Close(Bar - 2) < Low(Bar) Then", sCode)
    End Sub

    <Fact>
    Public Sub SyntaxErrorIsReportedWithItsLine()
        Dim oStatus As New CParseStatus()
        Parse("#Indicator" & vbCrLf & "Dim f As Single" & vbCrLf & "f = C +" & vbCrLf & "Return f" & vbCrLf, oStatus)

        Assert.False(oStatus.bOK)
        Assert.Equal(3, oStatus.nLineNumber)
        Assert.StartsWith("Line: 3;", oStatus.sErrorMsg)
    End Sub

    Private Shared Function Script(ByVal ParamArray asLines() As String) As String
        Return String.Join(vbCrLf, asLines) & vbCrLf
    End Function

    ''' <summary>
    ''' Valid lines translate: a Select after another Select's Case Else, a parenthesis inside a string, a string
    ''' appended with &amp;=, the spelling =&gt;, a call and an assignment on one line, a market-state formula.
    ''' </summary>
    <Fact>
    Public Sub ValidLinesTranslate()
        Dim oStatus As New CParseStatus()
        Dim sCode As String = Parse(Script("#Indicator", "Dim f As Single", "Select Case C", "Case 1", "f = 1", "Case Else", "f = 2", "End Select",
                                           "Select Case O", "Case 1", "f = 3", "End Select", "Return f"), oStatus)
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("Select Case Open(Bar)", sCode)

        sCode = Parse(Script("#Indicator", "Dim s As String = ""Close (""", "s &= ""x""", "Dim f As Single", "If C => O Then f = 1",
                             "AVG(C, 5) : f = f + 1", "Return f"), oStatus)
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("s = s & ""x""", sCode)
        Assert.Contains("If Close(Bar) >= Open(Bar) Then", sCode)

        Parse(Script("#NamedFormulaMarketState", "Return C > O"), oStatus)
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
    End Sub

    ''' <summary>
    ''' Broken lines are reported at their script line, not thrown or lost: after ':' splits, in the Then part
    ''' of a one-line If with a valid Else part, in a Case list, a #Param without its name.
    ''' </summary>
    <Fact>
    Public Sub BrokenLinesAreReportedAtTheirLine()
        Dim oStatus As New CParseStatus()
        Parse(Script("#Indicator", "Dim f As Single : Dim g As Single", "f = 1 : g = C +", "Return f"), oStatus)
        Assert.False(oStatus.bOK)
        Assert.Equal(3, oStatus.nLineNumber)

        Parse(Script("#Indicator", "Dim f As Single", "If C > O Then f = C + Else f = 2", "Return f"), oStatus)
        Assert.False(oStatus.bOK)
        Assert.Equal(3, oStatus.nLineNumber)

        Parse(Script("#Indicator", "Dim f As Single", "Select Case C", "Case 1 +", "f = 1", "End Select", "Return f"), oStatus)
        Assert.False(oStatus.bOK)
        Assert.Equal(4, oStatus.nLineNumber)

        Parse(Script("#Indicator", "#Param", "Return C"), oStatus)
        Assert.False(oStatus.bOK)
        Assert.Equal(2, oStatus.nLineNumber)
    End Sub

End Class
