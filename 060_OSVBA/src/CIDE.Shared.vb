' Parses compiler error logs into VBAErrorMsg arrays and formats them back into text. It also maps
' each script type to its folder, compile-project root and header tag, and classifies a script
' file by its extension, folder and header. DetermineScriptType uses GetScriptDirectory for the
' folder test and GetScriptDirective for the header test. DetermineScriptTypeFromFunctionName and
' GetVBAProgID both rely on DetermineScriptType. GetInstance lazily creates the shared goIDE
' object. Every method logs an exception that FilterNativeException accepts and then ends without
' a Return, so the caller gets its result type's default value.
Imports System.IO
Imports System.IO.Path
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports EldeLin
Imports EldeLin.AppGlobals
Imports EldeLin.AppGlobals.GlobalHandler
Imports EldeLin.enumPanel
Imports EldeLin.modGeneral
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.enumVBAScriptType
Imports EldeLin.enuVBACompileProject
Imports OSUtility.modAppUtils
Partial Public Class CIDE

#Region " Constants "
    ' Extensions and files names

    ' Sub directory as outlined in the UserApplicationPath

#End Region


#Region " Public Properties "

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Turns a compiler log into one VBAErrorMsg per recognised error. Two formats are handled:
    ''' output from the .NET VB compiler, detected by its banner anywhere in the log, and a
    ''' semicolon-separated "label: value" format for everything else. It returns an empty array
    ''' when no line matches, and Nothing after a logged exception.
    ''' </summary>
    Public Shared Function GetFailedFileVBAErrorMsg(ByVal sErrorLog As String) As VBAErrorMsg()
        Dim ErrorMsg() As VBAErrorMsg

        Dim sErrors() As String
        ' Holds the split columns of the current log line; both parsers reuse it.
        Dim sColumn() As String
        Dim sName As String
        Dim nCount As Integer
        ' FilterNativeException fills this with native stack text, which the handler then appends
        ' to the log entry.
        Dim sStack As String = String.Empty

        Try

            'Split the error log into it's individual error messages
            sErrors = Split(sErrorLog, vbNewLine)




            ' A first line beginning "****" is a header, not an error, so it is dropped before
            ' either parser runs; otherwise the second parser would try to read it as an error
            ' line.
            If sErrors.Length > 0 AndAlso sErrors(0).StartsWith("****") Then
                ' Shifts every entry down one slot in place, and ReDim Preserve then cuts off the
                ' duplicated last slot, e.g. {"****", "a", "b"} becomes {"a", "b"}.
                Array.Copy(sErrors, 1, sErrors, 0, sErrors.Length - 1)
                ReDim Preserve sErrors(sErrors.Length - 2)
            End If


            ' The banner match ignores case and searches the raw log, so it also sees the dropped
            ' "****" line.
            If sErrorLog.IndexOf("Microsoft (R) Visual Basic Compiler", StringComparison.OrdinalIgnoreCase) >= 0 Then
                If sErrors.Length >= 4 Then
                    ' Starts from an empty array so the Length test below works before the first
                    ' match.
                    ReDim ErrorMsg(-1)
                    Dim nIndex As Integer = 0
                    ' Starts at index 4, skipping the first four lines of compiler output; a log
                    ' with four or fewer lines yields an empty array.
                    For nCount = 4 To sErrors.Length - 1
                        ' Only lines that name a file under UserAppPath count as errors, which
                        ' filters out summary and context lines.
                        If sErrors(nCount).Contains(UserAppPath) Then
                            ' Splitting on ":" also splits at the drive colon. E.g.
                            ' "C:\U\VBA\Indicators\Foo.vb(12) : error BC30451: 'X' is not
                            ' declared." gives "C", "\U\VBA\Indicators\Foo.vb(12) ", " error
                            ' BC30451", " 'X' is not declared.", so column 1 holds the path with
                            ' its position suffix.
                            sColumn = Split(sErrors(nCount), ":")
                            If sColumn.Length >= 2 Then
                                ' Cuts the "(line,col)" suffix so that GetFileName yields "Foo.vb"
                                ' in the example; the position is discarded and nLine is set to 0.
                                If sColumn(1).Trim().EndsWith(")") Then
                                    Dim nPos = sColumn(1).LastIndexOf("(")
                                    If nPos > 0 Then
                                        sColumn(1) = sColumn(1).Substring(0, nPos)
                                    End If
                                End If
                                ' Grows the array one slot per match, so its length always equals
                                ' the number of errors parsed so far.
                                If ErrorMsg.Length <= nIndex Then ReDim Preserve ErrorMsg(nIndex)
                                ErrorMsg(nIndex) = New VBAErrorMsg(GetFileName(sColumn(1)))
                                ErrorMsg(nIndex).nLine = 0


                                If sColumn.Length Then
                                    ' Keeps only the text after the last colon, "'X' is not
                                    ' declared." in the example, followed by a space; a message
                                    ' that contains its own colon keeps only its final part.
                                    ErrorMsg(nIndex).sDescription &= sColumn(sColumn.Length - 1).Trim() & " "
                                Else
                                    ErrorMsg(nIndex).sDescription = "Unable to determine the compiling error."
                                End If

                                nIndex += 1
                            End If
                        End If
                    Next
                End If
            Else

                ' Sized for every line except the last, which the loop never reads; a log ending
                ' in a newline leaves an empty string in that last place. Unused slots are trimmed
                ' after the loop.
                ReDim ErrorMsg(sErrors.Length - 2)
                Dim nIndex As Integer = 0

                For nCount = 0 To sErrors.Length - 2
                    ' Expects the form "label: name; label: line; ...; reason", e.g. "Script: Foo;
                    ' Line: 12; Error: Type mismatch".
                    sColumn = Split(sErrors(nCount).Trim, ";")

                    ' Lines without two colon-bearing columns are skipped and use no slot, so
                    ' nIndex can fall behind nCount.
                    If sColumn.Length >= 2 AndAlso sColumn(0).Contains(":") AndAlso sColumn(1).Contains(":") Then
                        ' Takes the text after the first colon of column 0, "Foo" in the example;
                        ' a name containing a colon is cut at that colon.
                        sName = Split(sColumn(0), ":")(1).Trim
                        ' The line text "12" converts implicitly into nLine, and text that is not
                        ' numeric raises an exception that goes to the handler. The reason is the
                        ' whole last column, "Error: Type mismatch", followed by a space.
                        ErrorMsg(nIndex) = New VBAErrorMsg(sName)
                        'Parse the line number
                        ErrorMsg(nIndex).nLine = Split(sColumn(1), ":")(1).Trim

                        'Parse the reason
                        ErrorMsg(nIndex).sDescription &= sColumn(sColumn.GetUpperBound(0)).Trim & " "
                        nIndex += 1
                    End If
                Next nCount
                ' Trims the array to the parsed count; when nothing was parsed, ReDim to -1 leaves
                ' an empty array.
                ReDim Preserve ErrorMsg(nIndex - 1)
            End If


            Return ErrorMsg

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' Reached only when FilterNativeException accepts the exception; other exceptions
            ' propagate to the caller. After logging, the function returns Nothing.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Builds one line per message: the TL text for the file type and script name, then, if the
    ''' flags ask for them, "; " with the TL line-number text and "; " with the TL description text.
    ''' </summary>
    Public Shared Function ConvertErrorMsgIntoString(ByVal aoErrMsg() As VBAErrorMsg, ByVal bShowLineNum As Boolean, ByVal bShowDesc As Boolean,
                                                     ByVal sFileType As String) As String
        Dim nErrCount As Integer
        Dim sErrMessage As String = ""
        Dim sStack As String = String.Empty

        Try
            'Check if there is nothing to convert, and display
            If aoErrMsg Is Nothing Then
                ' Nothing and an empty array both give an empty string.
                Return ""
            End If

            For nErrCount = 0 To aoErrMsg.Length - 1

                'Add the problem script's line to the message
                sErrMessage &= TL(" %1: %2", sFileType, aoErrMsg(nErrCount).sName)

                'Add a line number to the message if necessary
                If (bShowLineNum) Then
                    ' The separator is added outside TL, so it stays the same in every language.
                    sErrMessage &= "; " + TL(" Line Num : %1", aoErrMsg(nErrCount).nLine)
                End If

                'Add a description to the message if necessary
                If (bShowDesc) Then
                    sErrMessage &= "; " + TL(" Description: %1", aoErrMsg(nErrCount).sDescription)
                End If

                ' Every message ends with vbNewLine, so a result that is not empty always ends
                ' with a line break.
                sErrMessage &= vbNewLine

            Next

            'Return the concatenated error message string.
            Return sErrMessage

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Returns the shared goIDE and creates it only while it is still Nothing. goIDE is assigned
    ''' before InitCompileGlobals runs, so if that call throws, later calls return the same object
    ''' without running the initialisation again.
    ''' </summary>
    Public Shared Function GetInstance() As CIDE

        Dim sStack As String = String.Empty

        Try

            ' The IDE comes up once, on first use, with its scripts compiled as at start-up.
            If goIDE Is Nothing Then
                goIDE = New CIDE()
                goIDE.InitCompileGlobals()
            End If
            Return goIDE

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ' Get script directory path in case it begins with the root Script directory 
    Public Shared Function GetScriptDirectory(ByVal nScriptType As enumVBAScriptType, ByVal sProject As String) As String
        Dim sStack As String = String.Empty

        Try

            ' Returns a folder fragment relative to the VBA root. Literal cases insert sProject
            ' every time, so an empty project gives e.g. "\Strategies\\Float" or "\Alerts\"; cases
            ' built on VBA_ constants add "\" & sProject only when the project is not empty.
            ' enuFilter shares the Boolean folder with enuBoolFunc, and unlisted types return "\".
            Select Case nScriptType
                Case enumVBAScriptType.enuIndicator
                    Return "\Indicators"
                Case enumVBAScriptType.enuSystem
                    Return "\Systems"
                Case enumVBAScriptType.enuStop
                    Return "\Stops"
                Case enumVBAScriptType.enuNamedFormulas
                    Return "\NamedFormulas"
                Case enumVBAScriptType.enuNamedFormulaMarketState
                    Return "\NamedFormulasMarketState"
                Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                    Return "\NamedFormulasTradeFiltering"
                Case enumVBAScriptType.enuNamedFormulaTradeRanking
                    Return "\NamedFormulasTradeRanking"
                Case enumVBAScriptType.enuFloatFunc
                    ' E.g. sProject "P1" gives "\Strategies\P1\Float"; DetermineScriptType passes
                    ' the grandparent folder here to rebuild this exact path.
                    Return "\Strategies" & "\" & sProject & "\Float"
                Case enumVBAScriptType.enuBoolFunc, enumVBAScriptType.enuFilter
                    Return "\Strategies" & "\" & sProject & "\Boolean"
                Case enumVBAScriptType.enuTechFormula
                    Return "\Lists" & "\" & sProject
                Case enumVBAScriptType.enuMeasurement
                    Return "\Measurements"
                Case enumVBAScriptType.enuOmniPilot
                    Return "\OmniPilot"
                Case enumVBAScriptType.enuColorChartsFunc
                    Return VBA_COLORCHARTS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuSetupFunc
                    Return VBA_SETUPS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuTradePlans
                    Return VBA_TRADEPLANS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuOptionTarget
                    Return VBA_OPTIONTARGETS
                Case enumVBAScriptType.enuTradeScopeFloat
                    Return "\TradeScopes" + "\" & sProject + "\Float"
                Case enumVBAScriptType.enuTradeScopeBool
                    Return "\TradeScopes" + "\" & sProject + "\Boolean"
                Case enumVBAScriptType.enuDynamicTrendFunc
                    Return VBA_DYNAMICTRENDS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuDSSSignalRankFunc
                    Return VBA_DSSSIGNALRANKS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuDSSMarketFilterFunc
                    Return VBA_DSSMARKETFILTERS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuAlertFunc
                    Return "\Alerts" & "\" & sProject
                Case enumVBAScriptType.enuQuickIndicator
                    Return VBA_QUICKINDICATORS
                Case enumVBAScriptType.enuInternalIndicator
                    Return VBA_INTERNALINDICATORS
                Case enumVBAScriptType.enuITSFilter
                    ' ITS filters and ranks sit in their own subfolders under the project, e.g.
                    ' "P1" gives VBA_ITS & "\P1\Filters", while ITS market-state scripts sit in
                    ' the project folder itself.
                    Return VBA_ITS & CStr(IIf(sProject = "", "", "\" & sProject)) & "\Filters"
                Case enumVBAScriptType.enuITSRank
                    Return VBA_ITS & CStr(IIf(sProject = "", "", "\" & sProject)) & "\Ranks"
                Case enumVBAScriptType.enuITSMarketState
                    Return VBA_ITS & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuSWMarketState
                    Return VBA_STRATEGYWIZARD & CStr(IIf(sProject = "", "", "\" & sProject))
                Case enumVBAScriptType.enuThrottle
                    Return VBA_THROTTLE & CStr(IIf(sProject = "", "", "\" & sProject))
                Case Else
                    ' Because "\" can never equal "\" + a non-empty folder name, unlisted types
                    ' fail the parent-folder test in DetermineScriptType.
                    Return "\"
            End Select

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Gives the absolute compile root under UserAppPath &amp; "\VBA". The "All" variants return
    ''' the whole category folder, and the single-project variants append sProject, e.g.
    ''' enuCompileStrategies with "P1" gives UserAppPath &amp; "\VBA\Strategies\P1".
    ''' enuCompileOuterloop uses sProject as a folder directly under VBA. Unlisted values return
    ''' String.Empty.
    ''' </summary>
    Public Shared Function GetProjectRootDirectory(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As String
        Dim sStack As String = String.Empty

        Try
            Select Case nCompileType
                Case enuVBACompileProject.enuCompileAllLists
                    Return UserAppPath + "\VBA\Lists"
                Case enuVBACompileProject.enuCompileLists
                    Return UserAppPath + "\VBA\Lists\" + sProject
                Case enuVBACompileProject.enuCompileAllColorCharts
                    Return UserAppPath + "\VBA\ColorCharts"
                Case enuVBACompileProject.enuCompileColorCharts
                    Return UserAppPath + "\VBA\ColorCharts\" + sProject
                Case enuVBACompileProject.enuCompileTradePlans
                    Return UserAppPath + "\VBA\TradePlans\" + sProject
                Case enuVBACompileProject.enuCompileAllTradePlans
                    Return UserAppPath + "\VBA\TradePlans"
                Case enuVBACompileProject.enuCompileSetups
                    Return UserAppPath + "\VBA\Setups\" + sProject
                Case enuVBACompileProject.enuCompileAllSetups
                    Return UserAppPath + "\VBA\Setups"
                Case enuVBACompileProject.enuCompileDynamicTrends
                    Return UserAppPath + "\VBA\DynamicTrends\" + sProject
                Case enuVBACompileProject.enuCompileDSSSignalRanks
                    Return UserAppPath + "\VBA\DSSSignalRanks\" + sProject
                Case enuVBACompileProject.enuCompileDSSMarketFilters
                    Return UserAppPath + "\VBA\DSSMarketFilters\" + sProject
                Case enuVBACompileProject.enuCompileOptionTargets
                    Return UserAppPath + "\VBA\OptionTargets"
                Case enuVBACompileProject.enuCompileTradeScopes
                    Return UserAppPath + "\VBA\TradeScopes\" + sProject
                Case enuVBACompileProject.enuCompileOuterloop
                    Return UserAppPath + "\VBA\" + sProject
                Case enuVBACompileProject.enuCompileAlerts
                    Return UserAppPath + "\VBA\Alerts\" + sProject
                Case enuVBACompileProject.enuCompileQuickIndicators
                    Return UserAppPath + "\VBA\QuickIndicators\" + sProject
                Case enuVBACompileProject.enuCompileInternalIndicators
                    Return UserAppPath + "\VBA\InternalIndicators\" + sProject
                Case enuVBACompileProject.enuCompileAllStrategies
                    Return UserAppPath + "\VBA\Strategies"
                Case enuVBACompileProject.enuCompileStrategies
                    Return UserAppPath + "\VBA\Strategies\" + sProject
                Case enuVBACompileProject.enuCompileAllITS
                    Return UserAppPath + "\VBA\ITS"
                Case enuVBACompileProject.enuCompileITS
                    Return UserAppPath + "\VBA\ITS\" + sProject
                Case enuVBACompileProject.enuCompileWizard
                    Return UserAppPath + "\VBA\StrategyWizard\" + sProject
                Case enuVBACompileProject.enuCompileThrottle
                    Return UserAppPath + "\VBA\Throttle\" + sProject
                Case Else
                    Return String.Empty
            End Select

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try
    End Function

    Public Shared Function GetScriptDirective(ByVal nScriptType As enumVBAScriptType) As String
        Dim sStack As String = String.Empty

        Try

            ' Returns the header tag that marks a script of each type. Several types share a tag:
            ' "#NamedFormula" serves four and "#Indicator" five, and "#Boolean" and "#Float" are
            ' also shared. DetermineScriptType's header scan returns its first match in enum
            ' order, so a shared tag resolves to whichever of those types comes first. Unlisted
            ' types return "", which that scan skips.
            Select Case nScriptType
                Case enumVBAScriptType.enuIndicator
                    Return "#Indicator"
                Case enumVBAScriptType.enuSystem
                    Return "#System"
                Case enumVBAScriptType.enuStop
                    Return "#Stop"
                Case enumVBAScriptType.enuNamedFormulas
                    Return "#NamedFormula"
                Case enumVBAScriptType.enuNamedFormulaMarketState
                    Return "#NamedFormula"
                Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                    Return "#NamedFormula"
                Case enumVBAScriptType.enuNamedFormulaTradeRanking
                    Return "#NamedFormula"
                Case enumVBAScriptType.enuFloatFunc
                    Return "#Float"
                Case enumVBAScriptType.enuBoolFunc
                    Return "#Boolean"
                Case enumVBAScriptType.enuFilter
                    Return "#Filter"
                Case enumVBAScriptType.enuColorChartsFunc
                    Return "#ColorCharts"
                Case enumVBAScriptType.enuTradePlans
                    Return "#TradePlans"
                Case enumVBAScriptType.enuSetupFunc
                    Return "#Setups"
                Case enumVBAScriptType.enuTechFormula
                    Return "#TechnicalFormula"
                Case enumVBAScriptType.enuMeasurement
                    Return "#Measurement"
                Case enumVBAScriptType.enuOmniPilot
                    Return "#OmniPilot"
                Case enumVBAScriptType.enuOptionTarget
                    Return "#OptionTargets"
                    ''''''''''''''''''' BEGIN TradeScopes '''''''''''''''''''
                Case enumVBAScriptType.enuTradeScopeFloat
                    Return "#Float"
                Case enumVBAScriptType.enuTradeScopeBool
                    Return "#Boolean"
                    ''''''''''''''''''' END TradeScopes '''''''''''''''''''
                Case enumVBAScriptType.enuDynamicTrendFunc
                    Return "#DynamicTrends"
                Case enumVBAScriptType.enuDSSSignalRankFunc
                    Return "#Indicator"
                Case enumVBAScriptType.enuDSSMarketFilterFunc
                    Return "#Indicator"
                Case enumVBAScriptType.enuAlertFunc
                    Return "#Boolean"
                Case enumVBAScriptType.enuQuickIndicator
                    Return "#Indicator"
                Case enumVBAScriptType.enuInternalIndicator
                    Return "#Indicator"
                Case enumVBAScriptType.enuITSFilter
                    Return "#Boolean"
                Case enumVBAScriptType.enuITSRank
                    Return "#Float"
                Case enumVBAScriptType.enuITSMarketState
                    Return "#Boolean"
                Case enumVBAScriptType.enuSWMarketState
                    Return "#Boolean"
                Case enumVBAScriptType.enuThrottle
                    Return "#Float"
                Case Else
                    Return ""
            End Select

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Classifies a script file in three stages: extension, folder, then header tag in the file
    ''' text. It returns enuInvalid for other extensions, for files in the temp folder that match no
    ''' type folder, for files starting with "'#NATIVE", and for files with no recognised header.
    ''' </summary>
    Public Shared Function DetermineScriptType(ByVal sPath As String) As enumVBAScriptType
        Dim sStack As String = String.Empty

        Try

            'No script type for non #{VBA or VB.NET file} files
            If Not StrComp(GetExtension(sPath), VBA_EXTENSION, vbTextCompare) = 0 AndAlso
               Not StrComp(GetExtension(sPath), VBNET_EXTENSION, vbTextCompare) = 0 Then
                ' Both extension comparisons ignore case, so ".TXT" and ".txt" are treated alike.
                Return enumVBAScriptType.enuInvalid
            End If

            Dim sProjectDirParent, sProjectDirGrandParent As String
            ' UserAppPath + VBA_DIRECTORY can produce a doubled backslash; collapsing it keeps the
            ' built paths comparable with GetDirectoryName output.
            Dim sProjectDir As String = Replace(UserAppPath + VBA_DIRECTORY, "\\", "\")
            sProjectDirParent = GetFileName(GetDirectoryName(sPath))
            sProjectDirGrandParent = GetFileName(GetDirectoryName(GetDirectoryName(sPath)))

            Dim sScript, sScriptDirective As String
            Dim nScriptType As enumVBAScriptType

            ' Determine script type from Directory Directive
            For nScriptType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuThrottle
                'Exception for custom lists
                If Not nScriptType = enumVBAScriptType.enuTechFormula Then
                    ' The first test matches on the parent folder's name alone, wherever it lies,
                    ' e.g. any "...\Indicators\x.txt". The other two accept the parent or
                    ' grandparent as the project name. For "<root>\VBA\Strategies\P1\Float\a.txt"
                    ' the grandparent "P1" rebuilds "\Strategies\P1\Float". TECHNICALFORMULA is
                    ' skipped here, so list scripts resolve only by header.
                    ' GetFullPath puts the folder in the form GetDirectoryName gives (on Mono, with '/').
                    If StrComp("\" + sProjectDirParent, GetScriptDirectory(nScriptType, String.Empty), vbTextCompare) = 0 OrElse
                        StrComp(GetDirectoryName(sPath), GetFullPath(sProjectDir + GetScriptDirectory(nScriptType, sProjectDirParent)), vbTextCompare) = 0 OrElse
                        StrComp(GetDirectoryName(sPath), GetFullPath(sProjectDir + GetScriptDirectory(nScriptType, sProjectDirGrandParent)), vbTextCompare) = 0 Then

                        Return nScriptType
                    End If
                End If
            Next

            ' Runs only after no type folder matched; such files in the temp folder are never
            ' classified by header.
            If StrComp(GetDirectoryName(sPath), sProjectDir + VBA_TEMPDIRECTORY, vbTextCompare) = 0 Then Return enumVBAScriptType.enuInvalid

            ' Determine script type from Script Directive
            sScript = CFile.Load(sPath)

            ' The marker must be the very first characters of the file, and this StartsWith test
            ' is case-sensitive, unlike the header scan below.
            If sScript.StartsWith("'#NATIVE") Then Return enumVBAScriptType.enuInvalid

            For nScriptType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuThrottle
                sScriptDirective = GetScriptDirective(nScriptType)
                If sScriptDirective.Length > 0 Then
                    ' Multiline makes ^ match at the start of every line, so the tag may sit on
                    ' any line, after optional whitespace, either bare or behind a VB comment
                    ' apostrophe. The test only checks a prefix, so a tag followed by more letters
                    ' still matches, and the first type in enum order wins.
                    If Regex.IsMatch(sScript, "^\s*" & sScriptDirective, RegexOptions.IgnoreCase Or RegexOptions.Multiline) OrElse
                        Regex.IsMatch(sScript, "^\s*'" & sScriptDirective, RegexOptions.IgnoreCase Or RegexOptions.Multiline) Then

                        Return nScriptType
                    End If
                End If
            Next

            ' Chr(39) wraps the path in apostrophes in the log text.
            Log("No VBA script type defined for: " + Chr(39) + sPath +
                Chr(39) + ". This file will be ignored")
            Return enumVBAScriptType.enuInvalid

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Finds a function's script type by locating its file. It tries sDirectory with the VBA
    ''' extension and then the VB.NET extension, then each type's folder under the VBA root found in
    ''' sDirectory. The first existing file goes to DetermineScriptType, so the result comes from
    ''' that file's own folder and header. If no file exists, it returns enuInvalid.
    ''' </summary>
    Public Shared Function DetermineScriptTypeFromFunctionName(ByVal sFunctionName As String, sDirectory As String) As enumVBAScriptType
        Dim sStack As String = String.Empty

        Try

            Dim nScriptType As enumVBAScriptType
            Dim sPath As String = sDirectory + "\" + sFunctionName + VBA_EXTENSION

            'If not local to the project root, the file must be native.
            If File.Exists(sPath) Then Return DetermineScriptType(sPath)
            'Check for VB.NET file
            sPath = sDirectory + "\" + sFunctionName + VBNET_EXTENSION
            If File.Exists(sPath) Then Return DetermineScriptType(sPath)

            ' Check vba roots for a native file
            Dim sProjectRoot As String
            ' InStr is 1-based and compares as text, ignoring case; subtracting 1 gives the
            ' 0-based index of "\VBA\". The root is then cut at that index plus the length of
            ' VBA_DIRECTORY.
            Dim nVBAPos As Integer = InStr(sDirectory, "\VBA\", CompareMethod.Text) - 1
            sProjectRoot = sDirectory.Substring(0, nVBAPos + VBA_DIRECTORY.Length)

            For nScriptType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuThrottle
                ' Uses an empty project, so project-scoped types probe their bare category folder,
                ' e.g. "\Strategies\\Float". For each type the VBA extension is tried before the
                ' VB.NET one.
                sPath = sProjectRoot + GetScriptDirectory(nScriptType, String.Empty) + "\" + sFunctionName + VBA_EXTENSION
                If File.Exists(sPath) Then Return DetermineScriptType(sPath)
                sPath = sProjectRoot + GetScriptDirectory(nScriptType, String.Empty) + "\" + sFunctionName + VBNET_EXTENSION
                If File.Exists(sPath) Then Return DetermineScriptType(sPath)
            Next

            Return enumVBAScriptType.enuInvalid

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

    ''' <summary>
    ''' Computes the script type from the path's folder and header, then hands both to the
    ''' two-argument overload; an enuInvalid result is passed on unchanged.
    ''' </summary>
    Public Shared Function GetVBAProgID(ByVal sPath As String) As String
        ' Get VBA component program id (for new component from Template Files or Instances)

        Dim sStack As String = String.Empty

        Try

            Return GetVBAProgID(sPath, DetermineScriptType(sPath))

        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine +
                        vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStack)
        End Try

    End Function

#End Region

#Region " Internal Methods "

#End Region

End Class
