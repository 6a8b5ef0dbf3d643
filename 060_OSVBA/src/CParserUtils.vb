Option Compare Text
Option Strict On

Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError

''' <summary>
''' Holds per-parse state (original lines by text and by number, the error list, the keyword table,
''' loop settings) together with shared string helpers. GetInstance hands out one shared instance.
''' </summary>
Public Class CParserUtils

    Private Shared moUtils As CParserUtils	'Singleton

#Region " Member Variables "
    Private moOriFile As Hashtable
    Private moErrors As ArrayList
    Private moConvFile As Hashtable
    Private moSortedOriFile As SortedList
    Private moArrVarNamesList As SortedList

    Private gbDebug As Boolean
    Private mbIIFFlag As Boolean

    Private msLoopInit As String
    Private msLoopEnd As String

    Private moCombinedOptLists As SortedList
    Private moKeyWordTable As SortedList

    Private moExtraLines As Hashtable

    Private moExpFunc As SortedList

    Private msBar As String
    Private msBarLoopVar As String

    Private moConditionVariableList As ArrayList
    Private mbNeedToCompare As Boolean
#End Region

    Friend Sub New()
        gbDebug = True
        ' moArrVarNamesList, moExpFunc and moConvFile stay Nothing until assigned. GetBarNum and
        ' FindFnCallByInternalVariable check the first two for Nothing.
        moOriFile = New Hashtable(New CaseInsensitiveHashCodeProvider, New CaseInsensitiveComparer)
        moSortedOriFile = New SortedList(New CaseInsensitiveComparer)
        moCombinedOptLists = New SortedList(New CaseInsensitiveComparer)
        moKeyWordTable = New SortedList(New CaseInsensitiveComparer)
        moErrors = New ArrayList
        moExtraLines = New Hashtable
        moConditionVariableList = New ArrayList
        ' The last constructed instance becomes the shared one that GetInstance returns, replacing
        ' any earlier instance.
        moUtils = Me
    End Sub

#Region " Property Accessors "

    ''' <summary>
    ''' Returns the live list, not a copy, so a caller's changes are seen by
    ''' CompareVariableToLoopCondition.
    ''' </summary>
    Public ReadOnly Property LoopConditionVariables() As ArrayList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moConditionVariableList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property NeedToCompareLoopCondition() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbNeedToCompare
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbNeedToCompare = Value
        End Set
    End Property

    Public ReadOnly Property HadIIF() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIIFFlag
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property FunctionVariable() As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moExpFunc
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As SortedList)
            moExpFunc = Value
        End Set
    End Property

    ''' <summary>
    ''' ConvertExp reads the "bar" entry of this table and ReverseExp the five single-letter
    ''' entries.
    ''' </summary>
    Public Property KeyWordPairTable() As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moKeyWordTable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sList As SortedList)
            moKeyWordTable = sList
        End Set
    End Property

    Public Property LoopInitValue() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msLoopInit
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msLoopInit = Value
        End Set
    End Property

    Public Property LoopEndValue() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msLoopEnd
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msLoopEnd = Value
        End Set
    End Property

    Public ReadOnly Property ExtraLines() As Hashtable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moExtraLines
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property OriFile() As Hashtable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moOriFile
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Hashtable)
            moOriFile = Value
        End Set
    End Property

    Public Property ArrayVariableNamesList() As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moArrVarNamesList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As SortedList)
            moArrVarNamesList = Value
        End Set
    End Property

    ' returns the ArrayList of errors that have occurred during parsing.
    Public Property ErrorList() As ArrayList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moErrors
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As ArrayList)
            moErrors = Value
        End Set
    End Property

#End Region

#Region "public constant "
    ''' <summary>
    ''' Prefixes for generated identifiers. TempVarName and TempArrayVarName append a running
    ''' number, so LANGVAR with 3 gives "_NAVar3".
    ''' </summary>
    Public Const FUNCNAME As String = "_NAFunction"
    Public Const EXPARRVAR As String = "_NAExpArrVar"
    Public Const EXPVAR As String = "_NAExpVar"
    Public Const LANGARRVAR As String = "_NAArrVar"
    Public Const LANGVAR As String = "_NAVar"
    Public Const LANGLOOP As String = "_NALoopVar"
    Public Const EXPLOOP As String = "_NAExpLoopVar"
    Public Const BOOLVAR As String = "_NABoolVar"

#End Region


    ' ******************************************************************************************
    '     FUNCTION: IsEmptyParenthese():  Function IsEmpty checks if the string is
    '               empty first. This function is different from IsEmpty. If the
    '		       string is '( ...)',  this function returns true, otherwise, returns false.
    '		       for test cases: '( )', '( ( ))', '( (), ())'.
    ' ******************************************************************************************
    Friend Shared Function IsEmptyParenthese(ByVal sExp As String) As Boolean

        ' Returns True only for "()" with optional outer whitespace. One "(" and one ")" are cut
        ' and nothing at all may remain, so "( )" and "(())" give False.
        If sExp Is Nothing OrElse sExp.Length = 0 Then Return False

        sExp = sExp.Trim

        If sExp.Length = 0 Then Return False

        'remove the left and right parantheses
        If CStr(sExp.Chars(0)) = "(" Then
            sExp = Right(sExp, sExp.Length - 1)
        End If

        If sExp Is Nothing OrElse sExp.Length = 0 Then Return False

        If CStr(sExp.Chars(sExp.Length - 1)) = ")" Then
            sExp = Left(sExp, sExp.Length - 1)
        End If

        If sExp Is Nothing OrElse sExp.Length = 0 Then Return True

        Return False

    End Function
    ' ******************************************************************************************
    '	FUNCTION :	RemoveParantheses(byval str as string)
    '
    '   PURPOSE:   removes the first letter that is "(" and the last letter that is ")", not
    '              "[" or "]" and returns the string if the first letter is "(" and the last
    '			   letter is ")".
    '              if sStr = "(ABC( XXX ))", RemoveParentheses returns "ABC( XXX )".
    '			   if sStr = "(ABC[3](XX))", RemoveParentheses returns "ABC[3]".
    '
    '			   Usage:
    '				str = RemoveParantheses(str)
    ' ******************************************************************************************
    Friend Shared Function RemoveOuterParentheses(ByVal sStr As String, ByVal bPairOnly As Boolean) As String

        Return CParserUtils.RemoveOuterParentheses(sStr, Nothing, bPairOnly)

    End Function

    ' ******************************************************************************************
    '	FUNCTION :	RemoveParantheses(sStr as string, sPref as string)
    '
    '   PURPOSE:   removes the first letter that is "(" and the last letter that is ")", not
    '              "[" or "]" and returns the string if the first letter is "(" and the last
    '			   letter is ")". The prefix before the parantheses will be returned.
    '              if sStr = "(ABC( XXX ))", RemoveParentheses returns "ABC( XXX )".
    '			   if sStr = "(ABC[3](XX))", RemoveParentheses returns "ABC[3]".
    ' ******************************************************************************************
    Friend Shared Function RemoveOuterParentheses(ByVal sStr As String, ByRef sPref As String, ByVal bPairOnly As Boolean) As String

        Dim nStart As Integer, nEnd As Integer
        Dim sTmp As String

        ' Only "()" counts as empty, so it comes back untouched and is never reduced to an empty
        ' string.
        If IsEmptyParenthese(sStr) Then Return sStr
        If sStr Is Nothing Then Return sStr

        ' sTmp keeps the trimmed input so the prefix can be found in it again at the end.
        sTmp = sStr.Trim

        If sStr Is Nothing OrElse sStr.Length = 0 Then Return sStr

        sStr = sStr.Trim

        If sStr.Length = 0 Then Return sStr

        Do
            nStart = 0

            ' Each pass looks only at the first character, so text such as "a+(b)" leaves the loop
            ' at once.
            If CStr(sStr.Chars(0)) = "(" Then
                ' nStart is passed ByRef, so after the call it holds a position reported by
                ' FindClosingPosition, not 0. The branches below compare that value against nEnd.
                nEnd = CParserUtils.FindClosingPosition(sStr, nStart)
                'same closing parentheses, remove them, go for next loop.							 
                If nEnd <> -1 AndAlso nEnd = sStr.Length - 1 Then
                    ' The first "(" closes at the very end, so both ends form one pair: "((a))"
                    ' becomes "(a)" and then "a" on the next pass. "(a)+(b)" does not qualify
                    ' because its first "(" closes at index 2.
                    sStr = sStr.Substring(1, nEnd - 1)
                    'different closing parentheses, but they are neighbors. remove them, go to next unless last closing parentheses
                ElseIf Not bPairOnly AndAlso nEnd <> -1 AndAlso nStart > nEnd AndAlso nEnd - 1 > 0 Then
                    sStr = sStr.Substring(1, nEnd - 1)
                    'no closing parentheses to current open parentheses
                ElseIf Not bPairOnly AndAlso nEnd = -1 AndAlso sStr.Length - 1 > nStart Then
                    ' An unmatched leading "(" is dropped: with bPairOnly False, "((a)" becomes
                    ' "(a)" here and "a" on the next pass.
                    sStr = Right(sStr, sStr.Length - nStart - 1).Trim
                Else
                    ' Jumping to EndLoop also skips the name-cutting step below, so "(a)+(b)"
                    ' comes back whole even when bPairOnly is False.
                    GoTo EndLoop 'can not remove any parentheses, exit
                End If
            Else
                Exit Do
            End If
        Loop

        If Not bPairOnly Then
            ' Name-cutting step, run only without bPairOnly and only when the loop above ended by
            ' finding no leading "(".
            nStart = sStr.IndexOf("(")

            If nStart = -1 Then
                Dim nEndParen As Integer = sStr.IndexOf(")")
                If nEndParen <> -1 Then
                    ' No "(" is left but a stray ")" remains, so everything from it on is dropped:
                    ' "a)" gives "a".
                    sStr = sStr.Substring(0, nEndParen).Trim
                End If
            Else
                nEnd = CParserUtils.FindClosingPosition(sStr, nStart)

                'string can be "(IsUpData[1](Close[0]) - close of(1 bar ago)[2](close[1]))
                If nEnd <> nStart AndAlso nEnd > 0 Then sStr = sStr.Substring(0, nStart)
            End If
        End If

        'End loop
EndLoop:
        ' sPref is everything in the trimmed input ahead of the result, including stripped "("
        ' characters: for "((a))" the result is "a" and sPref is "((".
        nStart = sTmp.IndexOf(sStr)
        sPref = sTmp.Substring(0, nStart)
        Return sStr.Trim

    End Function
    ' **************************************************************
    ' BODY: returns a string array containing substrings of sVar 
    '       if asVar is searched from index nIndex.
    ' *************************************************************
    Private Shared Function FormSubSet(ByVal asVars() As String, ByVal sVar As String, ByVal nIndex As Integer) As ArrayList

        ' Collects the later entries of asVars that contain sVar (after its outer parentheses are
        ' removed). A containing entry is placed before an entry it contains, and sVar itself is
        ' appended last. For {"MA", "MA2", "EMA"} from index 0 the result is {"MA2", "EMA", "MA"}.
        Dim oSubVars As New ArrayList
        Dim nCount As Integer
        Dim nCount1 As Integer
        Dim sVar1 As String
        Dim bAdded As Boolean

        bAdded = False
        sVar = RemoveOuterParentheses(sVar, False).Trim

        For nCount = nIndex + 1 To asVars.Length - 1

            sVar1 = asVars(nCount).Trim

            If StrComp(sVar1, sVar, CompareMethod.Text) <> 0 AndAlso
              InStr(sVar1, sVar, CompareMethod.Text) >= 1 AndAlso
              Not oSubVars.Contains(sVar1) Then

                bAdded = False
                For nCount1 = 0 To oSubVars.Count - 1

                    If InStr(sVar1, CStr(oSubVars(nCount1)), CompareMethod.Text) >= 1 Then
                        oSubVars.Insert(nCount1, sVar1)
                        bAdded = True
                        Exit For
                    End If

                Next

                If Not bAdded Then oSubVars.Add(sVar1)
            End If

        Next

        oSubVars.Add(sVar)

        Return oSubVars

    End Function

    ' **************************************************************
    ' BODY: organize asVars into a string array. The longest
    '       function name will be in asVars(0) , the shortest 
    '       function name will be in the last element in the array.
    ' *************************************************************
    Public Shared Function MoveLongestFnFront(ByVal asVars() As String) As String()

        ' Orders names so that one containing another comes first; a replacement pass in this
        ' order reaches "MA2" before "MA". Numeric entries are kept once each.
        Dim sNativeInfo As String = String.Empty

        Try

            Dim sTmp As String
            Dim nCount As Integer, nTmp As Integer
            Dim asVarCopy(asVars.Length - 1) As String
            Dim oNewVars As ArrayList
            Dim oTmpVars As New ArrayList

            Array.Copy(asVars, asVarCopy, asVars.Length)

            For nCount = 0 To asVars.Length - 1

                sTmp = asVarCopy(nCount).Trim

                If IsNumeric(sTmp) Then
                    'if the variable is not in asVars, add it.
                    If Not oTmpVars.Contains(sTmp) Then oTmpVars.Add(sTmp)
                Else
                    'returns the index of the substring in the array asVars
                    oNewVars = FormSubSet(asVarCopy, sTmp, nCount)

                    For nTmp = 0 To oNewVars.Count - 1

                        If Not oTmpVars.Contains(oNewVars(nTmp)) Then
                            oTmpVars.Add(oNewVars(nTmp))
                        End If

                    Next

                End If

                'exit the loop once the order is found.
                If oTmpVars.Count = asVars.Length Then
                    ' Once every input entry has been placed, the rest of the scan is skipped.
                    ' Duplicate inputs collapse, so the result can be shorter than asVars.
                    Exit For
                End If

            Next

            asVarCopy = CType(oTmpVars.ToArray(GetType(System.String)), String())

            Return asVarCopy

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************************
    ' 	FUNCTION INDEXOFANYINSTRING: returns the index of any substring inside
    '   the string sSource. It uses the function indexOfAny which returns
    '   the index of character in the string.
    ' ************************************************************************
    Public Shared Function IndexOfAnyInString(ByVal sSource As String, ByVal asStr As String(),
      ByVal bBitWise As Boolean) As Integer

        Dim sNativeInfo As String = String.Empty

        Try
            Return IndexOfAnyInString(0, sSource, asStr, bBitWise)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************************
    ' 	IndexOfAnyinString: find the earliest position of an element in 
    '   asStr(i). nStartPos is the index where the search should start.
    '   If bBitWise is true, the string should be always followed by a space,
    '   then the string becomes a real logical operator.
    '
    '   There is one special case: if there are quoted string inside sSource,
    '   indexOfany results would not work. We need to exclude all the strings
    '   inside the quotes.
    ' ************************************************************************

    Friend Shared Function IndexOfAnyInString(ByVal nStartPos As Integer, ByVal sSource As String, ByVal asStr() As String,
      ByVal bBitWise As Boolean) As Integer

        ' Returns the 0-based index of the earliest match, ignoring case, of any entry of asStr at
        ' or after nStartPos, or -1. With bBitWise an entry counts only when a space follows it,
        ' as in "And ".
        Dim nIndex As Integer = -1
        Dim nTemp As Integer, nCount As Integer
        Dim sQuote As String = """"
        Dim nFirstQuotePos As Integer = sSource.IndexOf(sQuote)
        Dim nSecQuotePos As Integer
        Dim bClosed As Boolean

        ' Only the first quoted literal is excluded, so matches inside later literals still count.
        ' With no closing quote, nothing from the first quote on is counted.
        If nFirstQuotePos > -1 Then
            nSecQuotePos = FindClosedQuote(sSource, nFirstQuotePos, bClosed)
        End If

        For nCount = 0 To asStr.Length - 1

            If bBitWise Then
                ' InStr is 1-based, hence nStartPos + 1 here and the - 1 on return.
                nTemp = InStr(nStartPos + 1, sSource, asStr(nCount) + " ", CompareMethod.Text)
            Else
                nTemp = InStr(nStartPos + 1, sSource, asStr(nCount), CompareMethod.Text)
            End If

            If nFirstQuotePos = -1 OrElse (nTemp - 1 < nFirstQuotePos OrElse (nSecQuotePos <> -1 AndAlso nTemp - 1 > nSecQuotePos)) Then

                If nTemp > 0 Then
                    'for finding earliest position
                    If nTemp < nIndex OrElse nIndex = -1 Then nIndex = nTemp
                End If

            End If

        Next

        If nIndex = -1 Then
            Return nIndex
        Else
            Return nIndex - 1
        End If

    End Function

    ' **************************************************************
    ' BODY: change var names with only [_a-zA-Z0-9] into regular expression
    '       one letter in the string sVar is embedded in [ ] and if the letter
    '       is an alphabet, the method adds both upper case and lower case
    '       of the letter into the parenthese. If the letter is a ^ or [, it is put
    '		into the parethese because in regular expression, ^ in [ ] means negative.
    '       For example, "^ , nt, SD, ATR" will become:
    '       "[^][n][t][S][D][A][T][R]".
    ' *************************************************************

    Friend Shared Function VarPatterns(ByVal sVar As String) As String

        ' Builds a pattern of one character class per character, with both cases for letters, so
        ' "H1" gives "[hH][1]". ReplaceBar can then match without RegexOptions.IgnoreCase.
        Dim sRep As String
        Dim [cChar] As Char
        Dim nCount As Integer

        'sRep is the string used to replace Var
        sRep = Nothing
        For nCount = 0 To sVar.Length - 1

            [cChar] = sVar.Chars(nCount)
            sRep = sRep & "["

            'preprocess the varible, insert the pattern. a to [aA]
            If Char.IsLetter([cChar]) Then
                'two reasons to put both upper and lower characters into the []
                'first: follow the regular expression pattern for [], special for ^
                'second: i use regular expression replaceFunction in the class regularexpression
                'to search the pattern, so the sVar order in the sExpression might be unchanged.
                sRep = sRep & Char.ToLower([cChar])
                sRep = sRep & Char.ToUpper([cChar])
            ElseIf [cChar] = "^"c OrElse [cChar] = "["c Then
                ' "^" and "[" are placed after a literal "[", so "^" gives "[[^]" and is not read
                ' as a negated class.
                sRep = sRep & "[" & CStr([cChar])
            Else
                sRep = sRep & [cChar]
            End If

            sRep = sRep & "]"

        Next

        Return sRep

    End Function

    ' **************************************************************
    ' BODY: replace the sOld with sNew. sOriExp is the string to be replaced.
    '		in sOld, does not use ALNum and _ as two letters to identify the end of
    '       variable.
    ' *************************************************************
    Public Shared Function ReplaceStringWith(ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String) As String

        Dim sNativeInfo As String = String.Empty

        Try
            Return CParserUtils.ReplaceStringWith(sOriExp, sOld, sNew, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' **************************************************************
    ' BODY: replace the sOld with sNew. sOriExp is the string to be replaced.
    '		in sOld, does not use ALNum and _ as two letters to identify the end of
    '       variable.
    '		bPatternWithBracket tells the method if [ is allowed after the pattern
    ' *************************************************************
    Public Shared Function ReplaceStringWith(ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String,
      ByVal bPatternWithBracket As Boolean) As String

        Dim sNativeInfo As String = String.Empty

        Try

            Dim m As Match, m2 As Match
            Dim sPatt As String
            Dim sTemp As String
            Dim sTmp As String = Nothing
            Dim nCount As Int16
            Dim oRegex As Regex
            Dim regex2 As Regex

            sOld = sOld.Trim
            sNew = sNew.Trim

            If sOld Is Nothing OrElse sOld.Length = 0 Then Return sOriExp
            ' Renaming to the same text, ignoring case, leaves the expression as it is.
            If StrComp(sOld, sNew, CompareMethod.Text) = 0 Then Return sOriExp

            ' VarPatterns turns each character into its own class, so "ma" becomes "[mM][aA]" and
            ' matches in any case.
            sOld = VarPatterns(sOld)

            'pattern ok, sOriExp will match sPatt
            If bPatternWithBracket Then
                ' Boundaries: the character before the name may not be "." or a word character.
                ' The character after may not be a name character, ".", "(" or a type suffix ! & #
                ' @ %. So "x.ma", "ma(3)" and "ma!" are left alone. With bPatternWithBracket True,
                ' "[" is also barred after the name, so "ma[1]" stays; with False it is replaced.
                sPatt = "[^.\w]" & sOld & "[^a-zA-Z0-9._([!&#@%]"
            Else
                sPatt = "[^.\w]" & sOld & "[^a-zA-Z0-9._(!&#@%]"
            End If

            'pad spaces in front of and after the string: use a leading and 
            'trailing space in the string to be parsed. This technique make the pattern easy to
            'handle. At the end, the leading and trailing space will be removed.
            sOriExp = " " & sOriExp & " "

            'must do the following two steps at least twice to make
            'sure all of patterns in the express have been replaced.
            'Since i have two separate statements and i replace the
            'matched pattern from sOld to sNew in the first statement,
            'in the second statement, i don't replace value, so we have
            'to do the replacement process again to replace 
            'the patterns that have not been replaced in the 1 st 
            'statement, that is why i do the whole process twice.
            For nCount = 0 To 1

                ' Each match swallows its boundary characters, so a name sharing a separator with
                ' the previous one is missed in the same pass. With sOld "a" and sNew "X", " a+a "
                ' becomes " X+a " in pass one and " X+X " in pass two.
                oRegex = New Regex(sPatt, RegexOptions.IgnoreCase)
                m = oRegex.Match(sOriExp)

                'do the process as long as any match is found
                While m.Success

                    sTemp = m.Value

                    regex2 = New Regex(sOld, RegexOptions.IgnoreCase)
                    m2 = regex2.Match(sTemp)

                    If m2.Success Then
                        sTmp = sTemp.Replace(m2.Value, sNew)
                    End If

                    ' String.Replace changes every copy of the matched text, boundary characters
                    ' included, not just this occurrence.
                    sOriExp = sOriExp.Replace(sTemp, sTmp)
                    m = m.NextMatch

                End While

            Next

            ' The returned string keeps the leading and trailing space added before the loops.
            Return sOriExp

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' ****************************************************************************
    ' FUNCTION: replace the variable which is not inside the quote
    '           and the variable is quoted its front and end.
    '			This function is different from ReplaceStringWith() which
    '			uses patterns including the leading and trailing characters.
    '           For example, sLine = "ABC(abc) < abc", this funciton only change "abc" to "_NAVar" not "abc)" to "_NAVar)".
    '           Pls note that bInFunction parameter tells the method that the variable that need to be
    '           replace may exist inside the parentheses and it has to be a function parameter.
    '           for example, RNA="IsUp(ABC(abc))" if bInFunction is true, "abc" is replaced. Otherwise, no replacement needed. 
    ' ****************************************************************************
    Friend Shared Function ReplaceNonString(ByVal sLine As String, ByVal sOld As String, ByVal sNew As String, ByVal bInFunction As Boolean) As String
        ' Replaces sOld with sNew outside quoted literals, comparing case-insensitively one
        ' character at a time. A hit counts only when a space, comma, ")" or "]" follows it, or it
        ' ends the line.
        Dim nCount As Integer, nIndex As Integer = 0, nLast As Integer = -1
        Dim bStrStart As Boolean, bStrEnd As Boolean
        Dim nStartPos As Integer
        Dim cTmp As Char
        Dim sTmp As String, sTmp2 As String
        Dim sLineCopy As String
        Dim bPartialMatch As Boolean

        sLine = sLine.Trim
        sLineCopy = sLine
        sOld = sOld.Trim

        'indexOf "("
        If bInFunction Then
            ' With bInFunction the scan starts just after the first "("; when there is none,
            ' IndexOf gives -1 and the scan starts at 0.
            nStartPos = sLine.IndexOf("(") + 1
            If nStartPos < 0 Then Return Nothing
        End If

        For nCount = nStartPos To sLine.Length - 1

            cTmp = sLine.Chars(nCount)

            ' Quote state: bStrStart marks that a literal has opened and bStrEnd that it has
            ' closed. A quote next to another quote ("" inside a literal) does not close it.
            If CStr(cTmp) = """" Then

                'at very first char, quoted character, sLine(nCount), Chars.
                If Not bStrStart Then
                    bStrStart = True
                    'replace old string with new string in string elements before the quotes.
                    If nCount > nStartPos Then sLineCopy = ReplaceStrInRange(sLineCopy, nLast + 1, nCount - 1, sOld, sNew, bPartialMatch)
                    'the second quoted char
                ElseIf bStrEnd Then
                    bStrEnd = False

                ElseIf nCount = sLine.Length - 1 Then

                    '2 cases will reach here: 1. quoted char only, 2. Regular string.
                    '1. quoted char only 
                    bStrEnd = True
                    'store the end position
                    nLast = nCount

                    '2. regular string The only reason to come here is that the range ends with a Char, so no error can happen.
                ElseIf CStr(sLine(nCount - 1)) <> """" AndAlso CStr(sLine(nCount + 1)) <> """" Then
                    bStrEnd = True
                    'store the end position
                    nLast = nCount
                End If

            End If

            ' Characters are compared only before the first quote or after a closing one. Inside a
            ' literal any partial match is dropped.
            If (bStrStart AndAlso bStrEnd <> False) OrElse
               (Not bStrStart AndAlso Not bStrEnd) Then

                'check one char once. if one char is not the same as the first char of sOld, restart checking.
                If Char.ToLower(cTmp) = Char.ToLower(sOld.Chars(nIndex)) Then

                    nIndex = nIndex + 1

                    If nIndex = sOld.Length Then

                        'the word has to be followed by SPACE, comma, closing parentheses or bracket,
                        'or be at the end of the string, so that the whole variable name is matched.
                        If (nCount = sLine.Length - 1 OrElse sLine(nCount + 1) = " "c OrElse
                           sLine(nCount + 1) = ","c OrElse sLine(nCount + 1) = ")"c OrElse
                           CStr(sLine(nCount + 1)) = "]") AndAlso
                           (nCount - sOld.Length < 0 OrElse Not (Char.IsLetterOrDigit(sLine(nCount - sOld.Length)) OrElse sLine(nCount - sOld.Length) = "_"c)) Then

                            'retrieve the string which begins and ends the substring desired
                            If nCount = sLine.Length - 1 Then
                                If bStrStart AndAlso bStrEnd <> False Then
                                    sTmp = sLine.Substring(nLast + 1, nCount - nLast)
                                Else
                                    sTmp = sLine.Substring(nCount - sOld.Length + 1, sOld.Length)
                                End If
                            ElseIf bStrStart AndAlso bStrEnd <> False Then
                                sTmp = sLine.Substring(nLast + 1, nCount - nLast + 1)
                            Else
                                sTmp = sLine.Substring(nCount - sOld.Length + 1, sOld.Length)
                            End If

                            sTmp2 = sTmp
                            ' Lower-casing both sides makes the match ignore case; any other text
                            ' taken along in sTmp comes back lower-cased.
                            sTmp = sTmp.ToLower.Replace(sOld.ToLower, sNew)

                            'if the first string is starting with "
                            'and the start pos is -1 and the last char is "
                            If bStrStart AndAlso bStrEnd <> False Then
                                sLineCopy = sLineCopy.Replace(sTmp2, sTmp)
                            Else
                                sLineCopy = ReplacePartOfString(nCount - sOld.Length + 1 + sLineCopy.Length - sLine.Length, nCount + 1 + sLineCopy.Length - sLine.Length, sLineCopy, sTmp2, sTmp)
                            End If

                            'record the end position of quotes
                            nLast = nCount
                            nIndex = 0 'reset
                        Else
                            nIndex = 0
                        End If

                    End If

                Else
                    nIndex = 0
                End If

            Else
                nIndex = 0
            End If

        Next

        Return sLineCopy.Trim

    End Function

    ' ****************************************************************************
    '	FUNCTION :	RemoveSpaceForNonStrings(sExpression as string, nLineNum as integer)
    '   PURPOSE:   removes all the spaces except the spaces inside quotes
    '			   USAGE:    sExpr = RemoveSpaceForNonStrings(sExpr, nLineNum)
    ' ****************************************************************************
    Friend Shared Function RemoveSpaceForNonStrings(ByVal sExpression As String, ByVal nLineNum As Integer) As String
        Dim nStartPos As Integer
        Dim nEndPos As Integer
        Dim sString As String, sStr As String, sQuoteStr As String
        Dim asStrings() As String = Nothing
        Dim nBegin As Integer, nCount As Integer
        Dim sNewExp As String = Nothing, sTail As String = Nothing
        Dim bClosed As Boolean

        ' Splits the text into (unquoted, quoted) pairs and removes spaces from the unquoted parts
        ' only. An unclosed quote returns the input unchanged, and text with no quote loses every
        ' space.
        nStartPos = sExpression.IndexOf(""""c)
        nBegin = 0

        If nStartPos <> -1 Then
            Do While nStartPos <> -1
                nEndPos = FindClosedQuote(sExpression, nStartPos, bClosed)
                If Not bClosed Then
                    Return sExpression
                Else
                    If asStrings Is Nothing Then
                        ReDim asStrings(1)
                    Else
                        ' Each closed literal adds two slots: the text before it and the literal
                        ' itself.
                        ReDim Preserve asStrings(asStrings.Length + 1)
                    End If
                    sString = sExpression.Substring(nBegin, nStartPos - nBegin)
                    sQuoteStr = sExpression.Substring(nStartPos, nEndPos - nStartPos + 1)

                    asStrings(asStrings.Length - 2) = sString
                    asStrings(asStrings.Length - 1) = sQuoteStr
                End If
                nBegin = nEndPos + 1
                'The end of the Parsing process
                If nBegin >= sExpression.Length Then Exit Do
                nStartPos = sExpression.IndexOf(""""c, nBegin)
            Loop
        Else
            Return sExpression.Replace(" ", "")
        End If

        ' Text after the last closing quote is appended as it stands, so 'a = "x y" + b' gives
        ' 'a="x y" + b'.
        If nBegin < sExpression.Length Then
            sTail = sExpression.Substring(nBegin)
        End If

        'remove spaces in each part of the string except quoted ones
        If asStrings Is Nothing OrElse asStrings.Length = 0 Then
            Return sExpression
        Else

            For nCount = 0 To asStrings.Length - 1

                If asStrings(nCount).Trim.StartsWith("""") Then
                    sNewExp = sNewExp & asStrings(nCount)
                Else
                    sStr = asStrings(nCount).Replace(" ", "")
                    sNewExp = sNewExp & sStr
                End If

            Next

            sNewExp = sNewExp & sTail

            Return sNewExp.Trim

        End If

    End Function

    ' ****************************************************************************
    '	FUNCTION :	replaceStrInRange(sLine as string, nStart as integer, nEnd as integer, sOld as string, sNew as string)
    '   PURPOSE:       find the pattern of sOld between sLine(nStart) and sLine(nEnd) 
    '				   and replace it with sNew 
    '				   sOld must be substring of sLine
    '
    '   USAGE:    str=replaceStrInRange(sLine, nStart, nEnd, sOld, sNew)
    ' ****************************************************************************
    Friend Shared Function ReplaceStrInRange(ByVal sLine As String, ByVal nStart As Integer, ByVal nEnd As Integer,
     ByVal sOld As String, ByVal sNew As String, ByRef bSuccess As Boolean) As String

        ' Looks for sOld between nStart and nEnd, ignoring case, as a name that ends at nEnd or
        ' before a space, comma, ")" or "]". The replacement is made in sFirst; the character at
        ' nEnd is in sLast and never changes. bSuccess tells whether any replacement was made.
        Dim nIndex As Integer
        Dim sTmp As String, sTmp2 As String

        bSuccess = False
        Dim nStartPos As Integer = nStart
        Dim sFirst As String = sLine.Substring(0, nEnd)
        Dim sLast As String = sLine.Substring(nEnd)

        For nStart = nStartPos To nEnd

            If Char.ToLower(sLine.Chars(nStart)) = Char.ToLower(sOld.Chars(nIndex)) Then
                nIndex = nIndex + 1

                If nIndex = sOld.Length Then

                    If nStart = nEnd OrElse sLine(nStart + 1) = " "c OrElse
                       sLine(nStart + 1) = ","c OrElse sLine(nStart + 1) = ")"c _
                       OrElse CStr(sLine(nStart + 1)) = "]" Then

                        ' sTmp runs from the previous match (or nStart) to the end of this one, so
                        ' that whole stretch comes back lower-cased.
                        sTmp = sLine.Substring(nStartPos, Math.Max(nIndex, nStart - nStartPos + 1))
                        sTmp2 = sTmp.Trim
                        sTmp = sTmp.ToLower.Replace(sOld.ToLower, sNew)
                        sFirst = sFirst.Replace(sTmp2, sTmp)
                        bSuccess = True

                        'reset nStartPos and nIndex
                        nStartPos = nStart + 1
                        nIndex = 0
                    Else
                        nStartPos = nStart + 1
                        nIndex = 0
                    End If
                End If

            Else
                nIndex = 0
            End If

        Next

        Return sFirst & sLast

    End Function

    ' *************************************************************
    '    Checks if the script type needs a return statement
    ' *************************************************************
    Friend Shared Function NeedReturnStmt(ByVal nScriptType As enumVBAScriptType) As Boolean

        ' Types not listed here, including any added to the enumeration later, get no return
        ' statement.
        Select Case nScriptType
            Case enumVBAScriptType.enuIndicator, enumVBAScriptType.enuSystem, enumVBAScriptType.enuBoolFunc, enumVBAScriptType.enuFilter,
                 enumVBAScriptType.enuFloatFunc, enumVBAScriptType.enuNamedFormulas, enumVBAScriptType.enuMeasurement, enumVBAScriptType.enuTechFormula,
                 enumVBAScriptType.enuNamedFormulaMarketState, enumVBAScriptType.enuNamedFormulaTradeFiltering, enumVBAScriptType.enuNamedFormulaTradeRanking, enumVBAScriptType.enuQuickIndicator
                Return True

            Case enumVBAScriptType.enuInvalid, enumVBAScriptType.enuStop
                Return False

            Case Else
                Return False

        End Select

    End Function
    ' *************************************************************
    ' FUNCTION:	GetInstance:  get the current instance of the class
    ' BODY:      if the instance is null, create one and return.
    '            otherwise, just return the class.
    ' ************************************************************
    Friend Shared Function GetInstance() As CParserUtils

        If moUtils Is Nothing Then
            moUtils = New CParserUtils
        End If

        Return moUtils

    End Function

    ' *************************************************************************
    ' 	FUNCTION 		GetPlotLineNames: returns the line names used in the
    '                                     plot methods of the script
    '   nScriptType         I    : the type of the script
    '   sErrorLine          O   :  the line has error.
    '   nErrorFlag          O     the code of the error flag
    ' ************************************************************************
    Friend Shared Function GetPlotLineNames(ByVal sScript As String, ByRef sErrorLine As String,
      ByVal nScriptType As enumVBAScriptType, ByRef nErrorFlag As enumErrorFlag) As String()

        Dim sFnName As String = Nothing
        Dim asLines() As String, nCount As Integer
        Dim asLineNames() As String = Nothing
        Dim sLine As String, sName As String, sTemp As String
        Dim oPairTags As New SortedList(New CaseInsensitiveComparer)

        'split lines
        asLines = sScript.Split(Chr(10))

        ' Lines are split on LF only; the Trim below drops a trailing CR.
        For nCount = 0 To asLines.Length - 1

            sLine = asLines(nCount).Trim

            'if this is a valid expression
            'Expression must begin with "plot"
            If sLine.Length > 0 AndAlso sLine.ToLower.StartsWith("plot") Then

                ' sFnName keeps its value from an earlier line when this line has no "(", because
                ' GetPlotLineName then leaves it untouched.
                sName = GetPlotLineName(sLine, sFnName, nScriptType = enumVBAScriptType.enuStop)

                ' In stop scripts, plot, plothist, plottrendline and plottext are rejected as
                ' InvalidInStop. So is any call whose first argument is not a quoted name.
                If sName Is Nothing AndAlso Not sFnName Is Nothing AndAlso nScriptType = enumVBAScriptType.enuStop Then
                    sErrorLine = sFnName
                    nErrorFlag = enumErrorFlag.InvalidInStop
                    Return Nothing
                ElseIf Not sName Is Nothing Then

                    If asLineNames Is Nothing Then
                        ReDim asLineNames(0)
                        asLineNames(0) = sName
                        ' oPairTags maps each plot function to its "|"-joined line names, so a
                        ' name may repeat under one function but not across functions. Plot("A")
                        ' twice is accepted; Plot("A") then PlotHist("A") gives DuplicatdLineName.
                        oPairTags.Add(sFnName, sName)
                    ElseIf Not IsElementInArray(sName, asLineNames) Then

                        'remove duplicated line name
                        ReDim Preserve asLineNames(asLineNames.Length)
                        asLineNames(asLineNames.Length - 1) = sName

                        If oPairTags.Contains(sFnName) Then
                            sTemp = CStr(oPairTags(sFnName))
                            sTemp = sTemp & "|" & sName
                            oPairTags(sFnName) = sTemp
                        Else
                            oPairTags.Add(sFnName, sName)
                        End If

                    Else

                        sTemp = "|" & CStr(oPairTags(sFnName)) & "|"

                        If InStr(sTemp, "|" & sName & "|", CompareMethod.Text) = 0 Then
                            sErrorLine = sLine
                            nErrorFlag = enumErrorFlag.DuplicatdLineName
                            Return Nothing
                        End If

                    End If

                ElseIf Not sFnName Is Nothing AndAlso StrComp(sFnName, "PlotLabel", CompareMethod.Text) <> 0 Then
                    ' Any call whose first argument is not a quoted name reaches here, because
                    ' GetPlotLineName returns before clearing sFnName. PlotLabel is exempt.
                    sErrorLine = sLine
                    nErrorFlag = enumErrorFlag.MissingLineName
                    Return Nothing
                End If

            End If

        Next

        ' Names come back sorted; Nothing means no named plot line was found.
        If Not asLineNames Is Nothing Then Array.Sort(asLineNames)
        Return asLineNames

    End Function

    ' *************************************************************************
    ' 	FUNCTION 		GetPlotLineName: returns the string between quotes
    '                                   which is the line name of plot method.
    ' ************************************************************************
    Private Shared Function GetPlotLineName(ByVal sLine As String, ByRef sFnName As String, ByVal bStop As Boolean) As String

        ' For 'Plot("Fast", x)', sFnName becomes "Plot" and "Fast" is returned. The first
        ' non-space character after "(" must open a quote, and a comma before the closing quote
        ' rejects the line.
        Dim nCount As Integer, nStart As Integer, nEnd As Integer
        Dim sLineName As String = Nothing
        Dim bQuoteStart As Boolean = False

        sLine = sLine.Trim

        nStart = sLine.IndexOf("(")

        If nStart > 0 Then

            sFnName = sLine.Substring(0, nStart).Trim

            For nCount = nStart + 1 To sLine.Length - 1

                If sLine(nCount) = """"c AndAlso Not bQuoteStart Then

                    bQuoteStart = True
                    nStart = nCount + 1

                ElseIf sLine(nCount) = """"c AndAlso bQuoteStart Then

                    nEnd = nCount
                    Exit For
                ElseIf sLine(nCount) = ","c AndAlso bQuoteStart Then
                    Return Nothing
                    'The name string has to start with quote
                ElseIf sLine(nCount) <> " "c AndAlso Not bQuoteStart Then
                    Return Nothing
                End If

            Next

            If Not bStop Then

                Select Case sFnName.ToLower

                    Case "plot", "plotprice", "plotvolume", "plottrendline", "plotpricetrendline",
                    "plotvolumetrendline", "plothist", "plottext"
                        sLineName = sLine.Substring(nStart, nEnd - nStart).Trim

                    Case Else
                        ' Unknown functions clear sFnName, so the caller reports nothing for them.
                        sFnName = Nothing

                End Select

            Else
                Select Case sFnName.ToLower

                    Case "plotvolume", "plotprice", "plotpricetrendline", "plotvolumetrendline"
                        sLineName = sLine.Substring(nStart, nEnd - nStart).Trim

                    ' In stop scripts these four take no line name, so the result stays Nothing
                    ' while sFnName is kept.
                    Case "plot", "plothist", "plottrendline", "plottext"

                    Case Else
                        sFnName = Nothing

                End Select

            End If

        End If

        Return sLineName

    End Function

    ' ****************************************************************************
    '	FUNCTION :	IsElementInArray(str as string, arrStr() as string)
    '
    '   PURPOSE:   checks if  str is IN arrStr()
    ' ****************************************************************************
    Public Shared Function IsElementInArray(ByVal sName As String, ByVal asString() As String) As Boolean

        Dim nCount As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            ' Both sides are trimmed and compared ignoring case; a Nothing array contains nothing.
            If asString Is Nothing Then Return False

            For nCount = 0 To asString.Length - 1
                If StrComp(asString(nCount).Trim, sName.Trim, CompareMethod.Text) = 0 Then Return True
            Next

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' ********************************************************************************************
    ' 	FUNCTION :	FindClosingPosition(str as string, nStartPos as integer)
    '
    '   PURPOSE:   find the position of mathing closing tag:( , {,[,
    '			   If the closing tag can not be found in the string, return -1
    '			   If the closing tag is not the one the user expects, return -1
    ' ********************************************************************************************
    Friend Shared Function FindClosingPosition(ByVal sExp As String, ByRef nStartPos As Integer) As Integer
        Return FindClosingPosition(sExp, nStartPos, enumBracketType.enumParenthesis)
    End Function

    ' ********************************************************************************************
    ' 	FUNCTION :	FindClosingPosition(str as string, nStartPos as integer)
    '
    '   PURPOSE:   find the position of mathing closing tag:( , {,[,
    '			   If the closing tag can not be found in the string, return -1
    '			   If the closing tag is not the one the user expects, return -1
    '          nStartPos returns the start position of open parentheses
    ' ********************************************************************************************
    Friend Shared Function FindClosingPosition(ByVal sExp As String, ByRef nStartPos As Integer, ByVal nType As enumBracketType) As Integer

        ' Returns the index of the bracket that closes the first opening bracket at or after
        ' nStartPos, or -1. nStartPos is rewritten: -2 when no opening bracket exists, the opening
        ' index when that bracket is never closed, otherwise a closing index at or after the one
        ' returned. Brackets inside quoted literals are counted like any other.
        Dim oStack As New Stack()
        Dim nOpen As Integer, nClose As Integer, nCount As Integer
        Dim sBrackets() As String = Split(GetBracketType(nType), "|", , CompareMethod.Text)

        ' The search starts at nStartPos, so a bracket before it is never seen.
        nOpen = sExp.IndexOf(sBrackets(0), nStartPos)

        If nOpen = -1 Then
            nStartPos = -2
            Return -1
        End If

        ' Worked case: "(a(b)c)" from 0 pushes 0 and 2, pops at the ")" at 4 and again at 6, finds
        ' no further ")" and returns 6.
        oStack.Push(nOpen)
        nClose = sExp.IndexOf(sBrackets(1), nOpen)

        If nClose = -1 Then
            nStartPos = CInt(oStack.Pop())
            Return -1
        End If

        nOpen = sExp.IndexOf(sBrackets(0), nOpen + 1)

        'use nOpen to represent the next opening bracket and nClose the next closing bracket
        While oStack.Count > 0
            'there is no more opening bracket.
            If nOpen = -1 Then
                ' With no opening bracket left, each remaining ")" closes one stacked opening;
                ' nCount keeps the last one popped.
                oStack.Pop()

                nCount = nClose

                'find the next closing bracket
                nClose = sExp.IndexOf(sBrackets(1), nClose + 1)

                'there is no matching closing bracket
                If nClose = -1 Then

                    If oStack.Count = 0 Then
                        nStartPos = nCount
                        Return nCount
                    Else
                        nStartPos = CInt(oStack.Pop())
                        Return -1
                    End If

                Else

                    If oStack.Count <> 0 Then Continue While
                    nStartPos = nClose
                    Return nCount
                End If

            Else
                'Find open.
                If nOpen < nClose Then
                    ' An opening bracket ahead of the next ")" nests one level deeper.
                    oStack.Push(nOpen)
                    'find next open
                    nOpen = sExp.IndexOf(sBrackets(0), nOpen + 1)
                    'Find close
                ElseIf oStack.Count > 0 Then
                    ' The next ")" comes first, so it closes the innermost open bracket; an empty
                    ' stack here means the match is found.
                    oStack.Pop()
                    If oStack.Count = 0 Then
                        nStartPos = nClose
                        Return nClose
                        'if oStack is not clear,
                    Else

                        nCount = nClose
                        nClose = sExp.IndexOf(sBrackets(1), nClose + 1)
                    End If
                End If
            End If
        End While

    End Function

    ' *************************************************************
    '    Return open and close bracket based on Type Enumeration
    ' *************************************************************
    Private Shared Function GetBracketType(ByVal nType As enumBracketType) As String

        ' Returns "open|close"; callers split the result on "|".
        Select Case nType
            Case enumBracketType.enumCurly
                Return "{|}"
            Case enumBracketType.enumParenthesis
                Return "(|)"
            Case enumBracketType.enumSquare
                Return "[|]"
            Case Else
                Return ""
        End Select

    End Function

    ' *************************************************************
    ' BODY	FUNCTION  :	FormattedStringWithRepeatedChar( num as integer, ch as char) as string
    '  PURPOSE       :	reformat each operator with same length of "|".
    ' USAGE:  returns the string with same length of the char.
    'str = FormatStringWithRepeatedChar(3, "|") = "|||".
    ' ************************************************************
    Friend Shared Function FormatStringWithRepeatedChar(ByVal nNum As Integer, ByVal nChar As Char) As String
        ' The separator is as long as the operator it replaces, so positions computed on the
        ' unmodified expression stay valid. Trim has no effect on "|".
        Dim sb As New System.Text.StringBuilder()
        sb.Append(nChar, nNum)
        Return sb.ToString.Trim
    End Function
    ' *************************************************************
    ' FUNCTION:	ReplaceLogicalBitWiseOperators(ByVal anPos() As Integer, ByVal sExp As String, ByVal asOpts() As String, ByVal bBitWise As False)

    ' BODY:  Repalces all logical or bitwise operators with "|" operator symbols
    '        to parse the string into an array of strings operators and pieces of equations  
    '        the function takes into account the condition of parentheses and no parentheses.

    ' RETURNS:	the string with ||| in place of operator. e.g. <= 
    ' ************************************************************
    Friend Shared Function ReplaceLogicalBitWiseOperators(ByVal anPos() As Integer, ByVal sExp As String, ByVal asOpts() As String, ByVal bBitWise As Boolean) As String

        ' Overwrites operators in sExp with "|" runs of the same length, working around the IIF
        ' calls listed in anPos, so the caller can later split the text into operands.
        Dim nCount As Integer = 0
        Dim nTempOpen As Integer, nClose As Integer
        Dim sTemp1 As String
        Dim nCounter As Integer = 0, bNoneConditional As Boolean, bEndOfParens As Boolean
        Dim nOpen As Integer
        Dim nLastOpt As Integer

        sTemp1 = sExp
        nOpen = IndexOfAnyInString(nCounter, sExp, asOpts, bBitWise)
        'reset nTempOpen as start of first pair of conditional parentheses
        nTempOpen = anPos(nCount) + 1 + "iif".Length
        If CStr(sExp.Chars(nTempOpen)) = "(" Then
        End If
        ' nTempOpen is the "(" after "iif". anPos holds the index of the delimiter matched before
        ' it, so for " iif(a>1,2,3)" the match is at 0 and 0 + 1 + 3 = 4.
        nCounter = nTempOpen
        'Find closing parens pos to handle next conditional parentheses
        nClose = CParserUtils.FindClosingPosition(sExp, nTempOpen)
        ' nClose is the closing parenthesis of the current IIF; each operator found is classified
        ' against nCounter and nClose.
        While nOpen <> -1
            Dim bConditional As Boolean
            bConditional = False

            'Case()
            If nOpen < nCounter Then
                bConditional = True
                bNoneConditional = False
            ElseIf nOpen >= nClose OrElse nOpen <= nCounter Then
                'entering a external no conditional parens
                'before each condionality arrives, look into IIF arrays to detect if the next no conditional parentheses follow the current no conditional parentheses.
                nCount = nCount + 1     'moves nCount one ahead of current location

                'check for end of Array condition-setup for if no other arrays left
                bNoneConditional = True
                ' Advance to the first later IIF whose "(" lies past the current one's closing
                ' parenthesis.
                While nCount < anPos.Length 'checks for other arrays
                    'get first conditional parens location in the iif array being checked
                    nTempOpen = (anPos(nCount) + 1 + "iif".Length)

                    'iif(abc = bcd or abc > 5, 3, 4) and aarr(bar) >= 4, "||" && "|" = "|||" 

                    'if the open parens pos is after the close parens pos, use it
                    If nTempOpen > nClose Then
                        nCounter = nTempOpen
                        bEndOfParens = False
                        Exit While
                    End If
                    nCount = nCount + 1
                End While
                If nCount >= anPos.Length Then
                    bEndOfParens = True
                End If
            Else
                'Case(<op>(),)
                bConditional = False
                bNoneConditional = False
            End If

            If nOpen < nCounter OrElse bEndOfParens OrElse bConditional Then     'Case(),)
                'Must at first find out if the operator is a combined operator, then replace it with the correct number of symbol.
                Dim nCurrLogOptPos As Integer, sLogOpr As String, sep As String
                If bBitWise Then
                    'returns the position of a space after the operator, thus, the difference between nCurrLogOptPos and nOpen is the number of chars in the current operator.
                    nCurrLogOptPos = sExp.IndexOf(" ", nOpen)

                    'returns the the element in the exp string from the begining location of the logical operator with the length of the operator.
                    sLogOpr = sExp.Substring(nOpen, nCurrLogOptPos - nOpen).Trim
                    'replace symbols with the right number of "|" based on the length of the operator.

                    sep = FormatStringWithRepeatedChar(sLogOpr.Length, CType("|", Char))

                    'prevents ANDAlso & ORElse from returning an error if passed through the parser
                    If sLogOpr.ToUpper.StartsWith("AND") Then   'works for And and AndAlso
                        ' "AndAlso" is 7 characters and "OrElse" 6. Text read up to the next space
                        ' that is longer than the keyword is cut back to it, with a bar run of
                        ' matching length.
                        If sLogOpr.Length > "AndAlso".Length Then

                            sLogOpr = "AndAlso"
                            sep = "|||||||"
                        End If
                    ElseIf sLogOpr.ToUpper.StartsWith("OR") Then    'works for Or and OrElse
                        If sLogOpr.Length > "OrElse".Length Then

                            sLogOpr = "OrElse"
                            sep = "||||||"
                        End If
                    End If

                Else
                    'if the operator is a combined opertor like ">=", replace it by "||"
                    sLogOpr = CStr(sExp.Chars(nOpen))
                    sep = "|"
                    ' ">=", "<=" and "<>" become "||"; a single comparison character becomes "|".
                    If CParserUtils.IsCombinedOptBasedOnFirstOpt(sExp, nOpen) Then
                        sLogOpr = sLogOpr & CType(IIf(sExp(nOpen + 1) = "="c, "="c, ">"c), Char)
                        sep = "||"
                    End If

                End If

                If bEndOfParens Then
                    sTemp1 = ReplaceOperatorsWithSep(nLastOpt + 1, sTemp1.Length - 1, sTemp1, sLogOpr, sep, False)
                Else
                    sTemp1 = CParserUtils.ReplaceOperatorsWithSep(nLastOpt + 1, nCounter, sTemp1, sLogOpr, sep, False)
                End If

            End If
            ' starts searching after the operator

            nLastOpt = nOpen
            If Not bEndOfParens Then
                If bNoneConditional Then
                    nClose = CParserUtils.FindClosingPosition(sExp, nTempOpen)
                End If
            End If
            ' Resuming two characters later steps over the whole of a one- or two-character
            ' operator.
            nOpen = CParserUtils.IndexOfAnyInString(nOpen + 2, sExp, asOpts, bBitWise)
        End While

        Return sTemp1.Trim

    End Function


    ' *************************************************************
    ' FUNCTION:  IsCombinedOptBasedOnFirstOpt(ByVal sExp As String, ByVal nFrtLogOptPos As Integer) As Boolean

    ' BODY: determines if the first opertor is part of a combined operator based
    '       on the position of the first letter of the operator.
    '       for example: sExp = "15>=..." returns true
    '	    only applies to the first option in the operator i.e the > in >= or < in <= or <>
    ' ************************************************************
    Friend Shared Function IsCombinedOptBasedOnFirstOpt(ByVal sExp As String, ByVal nFrtLogOptPos As Integer) As Boolean

        Dim cTempChar As Char

        ' The character after a ">" or "<" is read without a bounds check, so nFrtLogOptPos must
        ' not be the last index when it holds one of them.
        cTempChar = sExp(nFrtLogOptPos)

        If cTempChar = ">"c Then
            If sExp(nFrtLogOptPos + 1) = "="c Then
                Return True
            Else
                Return False
            End If
        ElseIf CStr(cTempChar) = "<" Then
            If sExp(nFrtLogOptPos + 1) = "="c OrElse sExp(nFrtLogOptPos + 1) = ">"c Then
                Return True
            End If
        End If


        Return False

    End Function

    ' *************************************************************
    ' FUNCTION:	   ReplaceOperatorsWithSep(ByVal sExp As String, ByVal sOpt As String, ByVal sep As String)
    ' BODY:        Given a string sExp to be changed, a string sOpt to be replaced, a string sep to replace sOpt
    '           and an integer nPos to indicate the start index of the string to be parsed,
    '            this method returns a string in which sOpt is replaced with sep in the
    '          substring of sExp which starts at nPos and ends at nEndPos.
    ' ************************************************************
    Friend Shared Function ReplaceOperatorsWithSep(ByVal nPos As Integer, ByVal nEndPos As Integer, ByVal sExp As String,
      ByVal sOpt As String, ByVal sep As String, ByVal bBitWise As Boolean) As String

        ' Only the trimmed text in [nPos, nEndPos) is edited, then every copy of that text in sExp
        ' is replaced. The overload passes Length - 1 as the end, so the last character lies
        ' outside the range.
        Dim sTmp As String = sExp.Substring(nPos, nEndPos - nPos).Trim
        Dim sNewChar As String

        If bBitWise Then

            ' Bitwise branch: ReplaceNonString runs until the text stops changing, re-padding with
            ' spaces each round so an operator at either end still has spaces around it.
            Do While InStr(sExp, sOpt, CompareMethod.Text) <> 0

                sNewChar = ReplaceNonString(sExp, sOpt, sep, False)
                'avoid infinite loop
                If StrComp(sNewChar, sExp.Trim, CompareMethod.Text) = 0 Then
                    sExp = " " & sNewChar & " "
                    Exit Do
                Else
                    sExp = " " & sNewChar & " "
                End If

            Loop

        Else

            'the new string is the substring in which all sOpt is replaced with sep
            sNewChar = sTmp.Replace(sOpt, sep)

            '2. replace the old string with new string in the current expression
            sExp = sExp.Replace(sTmp, sNewChar)

        End If

        Return sExp

    End Function
    ' *************************************************************
    ' FUNCTION:	   ReplaceOperatorsWithSep(ByVal sExp As String, ByVal sOpt As String, ByVal sep As String) As String
    ' PURPOSE: overload to the above method, default nPos to 0
    ' ************************************************************
    Friend Shared Function ReplaceOperatorsWithSep(ByVal sExp As String, ByVal sOpt As String, ByVal sep As String, ByVal bBitWise As Boolean) As String

        Return ReplaceOperatorsWithSep(0, sExp.Length - 1, sExp, sOpt, sep, bBitWise)

    End Function

    ' *************************************************************
    ' FUNCTION InStrFn(ByVal sSource As String, ByVal sStr2 As String, ByVal asPrefix As String(), ByVal asSuffix As String()) As Integer()
    ' PURPOSE:  checks whether sStr2 can be found in sSource and returns the index for each occurrence. A list of prefixes and suffixes are listed in the array asPrefix and asSuffix, respectively, and are prepended and appended to sStr2 before matching sStr2 against sSource. Each prefix and suffix is a regex pattern string.
    ' ************************************************************
    Public Shared Function InStrFn(ByVal sSource As String, ByVal sStr2 As String,
      ByVal asPrefix() As String, ByVal asSuffix() As String) As Integer()

        Dim sNativeInfo As String = String.Empty

        Try

            Dim m As Match
            Dim sRegexPrefix As String = Nothing
            Dim sRegexSuffix As String = Nothing
            Dim nCount As Integer, sRegexPattern As String
            Dim oRegex As Regex
            Dim nIndexes() As Integer = Nothing
            Dim nLen As Integer

            For nCount = 0 To asPrefix.Length - 1
                sRegexPrefix += asPrefix(nCount)
            Next

            For nCount = 0 To asSuffix.Length - 1
                sRegexSuffix += asSuffix(nCount)
            Next

            ' The prefix and suffix arrays are each joined into one character class: {" ", "("}
            ' and {"("} give "[ (]iif[(]". A "-" placed between two other entries forms a range.
            ' Returned indexes point at the prefix character, one before sStr2; Nothing means no
            ' match.
            sRegexPattern = "[" & sRegexPrefix & "]" & sStr2 & "[" & sRegexSuffix & "]"

            oRegex = New Regex(sRegexPattern, RegexOptions.IgnoreCase)
            m = oRegex.Match(sSource)

            If m.Success Then
                ReDim nIndexes(0)
                nIndexes(0) = m.Index
                nLen = 1
                m = m.NextMatch
            End If

            While m.Success
                nLen = nIndexes.Length
                ReDim Preserve nIndexes(nLen)
                nIndexes(nLen) = m.Index
                m = m.NextMatch
            End While

            Return nIndexes

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    ' *************************************************************
    ' FUNCTION:	   GetRelationalPiece(ByVal sExp As String) As String
    ' BODY:            returns String equationContainer
    '                  parses the expression and replaces all the logical operators
    '                  like <> with || operator symbols. The equationContainer contains all the
    '                  relational pieces that make up the condition of the If statement and relational statment
    ' ************************************************************

    Public Shared Function GetRelationalPiece(ByVal sExp As String) As String

        Dim bDoubleNum As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim asLogOpts() As String = {"AndAlso", "OrElse", "Or", "And", "Xor", "Not"}
            Dim asOpts() As String = {"<=", "<>", ">=", "<", ">", "="}
            Dim nCount As Integer

            ' ReformatString pads the text with one space at each end, so operators and names at
            ' the edges have a delimiter.
            sExp = ReformatString(sExp.Trim)

            ' Any "iif(" preceded by a space, "(", "," or an arithmetic sign sends the expression
            ' down the IIF-aware path.
            Dim nPos() As Integer = InStrFn(sExp, "iif", New String() {" ", "(", ",", "*", "/", "+", "-"}, New String() {"("})

            If Not nPos Is Nothing Then Return GetRelationalPieceWithIIF(nPos, sExp, asLogOpts, asOpts)

            If IsNumericOrLiteral(sExp, False, bDoubleNum) Then
                ' A literal with a decimal point gets the Single type character: "1.5" becomes
                ' "1.5!".
                If bDoubleNum Then sExp = sExp.Trim & "!"
                Return sExp
            End If

            ' asOpts and asLogOpts are walked with the same index, so both arrays must keep six
            ' entries. For "a <= 5 And b > 2" the result is " a | 5 | b | 2 ".
            For nCount = 0 To asOpts.Length - 1

                'replace non-word containing operators
                sExp = ReplaceOperatorsWithSep(sExp, asOpts(nCount), "|", False)

                'replace operators like "and, or, Xor, Not in the string"
                sExp = ReplaceOperatorsWithSep(sExp, " " & asLogOpts(nCount) & " ", "|", True)

            Next

            'for every "||||||", replace it with single "|"
            sExp = ReplaceString(sExp, "  ", " ")
            ' ReplaceString repeats until nothing changes, so any run of bars collapses to one:
            ' "a|||b" gives "a|b".
            Return ReplaceString(sExp, "||", "|")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    ' FUNCTION GetRelationalPieceWithIIF(ByVal nPos() As Integer, ByVal sExp As String, ByVal asKeywords As String()) As String
    ' BODY:
    ' ************************************************************
    Private Shared Function GetRelationalPieceWithIIF(ByVal anPos() As Integer, ByVal sExp As String, ByVal asKeywords As String(), ByVal asOpts As String()) As String

        Dim sReturn As String

        sReturn = ReplaceLogicalBitWiseOperators(anPos, sExp, asOpts, False)

        'prepend blank to front of the expression
        If sReturn.Substring(0, 4).ToUpper.StartsWith("IIF(") Then
            ' ReplaceLogicalBitWiseOperators returns trimmed text, and InStrFn needs a delimiter
            ' before "iif"; without the blank, a leading IIF would not be found.
            sReturn = " " & sReturn
        End If

        ' The second pass handles the logical keywords, which count only when a space follows
        ' them.
        sReturn = ReplaceLogicalBitWiseOperators(InStrFn(sReturn, "iif", New String() {" ", "(", ",", "*", "/", "+", "-"}, New String() {"("}), sReturn, asKeywords, True)
        sReturn = ReplaceString(sReturn, "  ", " ")
        sReturn = ReplaceString(sReturn, "||", "|")
        Return ReplaceString(sReturn, "| |", "|").Trim

    End Function
    ' *************************************************************
    '     BODY:  CParserUtils.TempVarName()
    ' ************************************************************
    Friend Shared Function TempVarName(ByRef nNum As Integer, ByVal bInExpParser As Boolean, ByVal bLoopVar As Boolean) As String
        Return TempVarName(nNum, bInExpParser, bLoopVar, False)
    End Function

    ' *************************************************************
    ' FUNCTION:	  Public Shared Function TempVarName(ByRef nNum As Integer, ByVal bInExpParser As Boolean, ByVal bLoopVar As Boolean, ByVal bBool As Boolean) As String
    ' 
    ' BODY:
    '   Notes:   Added bBool flag to enable use of the BOOL  constant that creates a seperate line of code from isUp functions
    '        
    ' ************************************************************
    Public Shared Function TempVarName(ByRef nNum As Integer, ByVal bInExpParser As Boolean, ByVal bLoopVar As Boolean,
      ByVal bBool As Boolean) As String

        Dim sNativeInfo As String = String.Empty

        Try

            ' The counter rises before use, so the first name ends in 1: nNum 0 gives "_NAVar1"
            ' and leaves nNum at 1. bBool wins over bLoopVar, which wins over the plain kinds.
            nNum = nNum + 1

            If bBool Then
                Return CParserUtils.BOOLVAR & nNum
            End If

            If bLoopVar Then
                If bInExpParser Then
                    Return CParserUtils.EXPLOOP & nNum
                Else
                    Return CParserUtils.LANGLOOP & nNum
                End If
            End If

            If bInExpParser Then
                Return CParserUtils.EXPVAR & nNum
            Else
                Return CParserUtils.LANGVAR & nNum
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    ' FUNCTION:	    TempArrayVarName(ByVal nNum As Integer, ByVal bInExp As Boolean) As String
    ' BODY:   Generates a unique array variable name and appends it to the _NA descriptor
    '         also increments the counter
    ' ************************************************************
    Public Shared Function TempArrayVarName(ByRef nNum As Integer, ByVal bInExp As Boolean) As String

        Dim sNativeInfo As String = String.Empty

        Try

            ' Counts the same way as TempVarName: nNum 4 gives "_NAArrVar5" or "_NAExpArrVar5".
            nNum = nNum + 1

            If bInExp Then
                Return CParserUtils.EXPARRVAR & nNum
            Else
                Return CParserUtils.LANGARRVAR & nNum
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    '  FUNCTION	  IsNonQuoteCharPartOfString:  checks if the character in sLine is part of a string.
    '    sExp       the character
    '    nExpStartPos      the position of the sExp in the orginal string
    '  returns true if the character is inside a quoted string.
    '  bValid = TRUE only if sExp is a single non quote character.
    ' ************************************************************
    Public Shared Function IsNonQuoteCharPartOfString(ByVal sLine As String, ByVal sExp As String,
      ByVal nExpStartPos As Integer, ByRef bValid As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            Dim nStartPos As Integer
            Dim nEndPos As Integer
            Dim bClosed As Boolean

            ' Only a single non-quote character is checked; anything else sets bValid False and
            ' returns False.
            If sExp.Length <> 1 OrElse sExp = """" Then
                bValid = False
                Return False
            End If

            bValid = True

            While True

                nStartPos = sLine.IndexOf(""""c, nStartPos)

                'if the first quote is after nExpStartPos
                If nStartPos = -1 OrElse nStartPos > nExpStartPos Then
                    Return False
                End If

                nEndPos = FindClosedQuote(sLine, nStartPos, bClosed)

                If nEndPos = -1 Then Return False

                'is part of a string
                If nEndPos > nExpStartPos AndAlso nStartPos < nExpStartPos Then
                    ' True only when nExpStartPos lies strictly between a quote and its closing
                    ' quote. In 'x = "a,b"' the comma at 6 lies between the quotes at 4 and 8.
                    Return True
                Else
                    nStartPos = nEndPos + 1
                End If

            End While

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    '     BODY:  sets the variable into the temporary Bar member varible
    ' ************************************************************
    Friend Sub SetBarVarName(ByVal sName As String)
        msBar = sName
    End Sub

    ' *************************************************************
    '     BODY:  sets the replacement variable for the Bar member varible
    ' ************************************************************
    Friend Sub SetBarReplacementVarName(ByVal sName As String)
        msBarLoopVar = sName
    End Sub


    ' *************************************************************
    ' FUNCTION:	    AddVariableIntoLoopConditionList(sName as String)
    ' BODY:  adds the variable in upper case into moConditionVariableList
    '        if it is not in the collection yet.
    ' ************************************************************
    Friend Sub AddVariableIntoLoopConditionList(ByVal sName As String)

        ' Stored upper-case because ArrayList.Contains compares exactly;
        ' CompareVariableToLoopCondition upper-cases its argument to match.
        sName = sName.ToUpper.Trim
        If Not moConditionVariableList.Contains(sName) Then
            moConditionVariableList.Add(sName)
        End If

    End Sub

    ' *************************************************************
    '  FUNCTION :	copyArray(sSource as string, sDest as string) as string
    '  PURPOSE  :	makes string for Array.Sort (to copy array before sorting).
    ' ************************************************************
    Friend Function CopyArray(ByVal sSource As String, ByVal sDest As String) As String
        ' CopyArray("a", "b") gives "ReDim b(a.Length - 1)" and "Array.Copy(a, b, b.Length)", each
        ' ending in CRLF.
        Return "ReDim " & sDest & "(" & sSource & ".Length - 1)" & vbCrLf _
          & "Array.Copy(" & sSource & ", " & sDest & ", " & sDest & ".Length)" & vbCrLf
    End Function

    ' *************************************************************
    '  FUNCTION :	AddDataKeywords()
    '  PURPOSE  :	Populates the Keyword Table with the data column key words
    ' ************************************************************
    Private Sub AddDataKeyWords()

        ' ReverseExp looks up exactly these five single-letter keys; an entry already in the table
        ' is kept.
        If Not moKeyWordTable.ContainsKey("H") Then
            moKeyWordTable.Add("H", "High")
        End If

        If Not moKeyWordTable.ContainsKey("L") Then
            moKeyWordTable.Add("L", "Low")
        End If

        If Not moKeyWordTable.ContainsKey("O") Then
            moKeyWordTable.Add("O", "Open")
        End If

        If Not moKeyWordTable.ContainsKey("C") Then
            moKeyWordTable.Add("C", "Close")
        End If

        If Not moKeyWordTable.ContainsKey("V") Then
            moKeyWordTable.Add("V", "Volume")
        End If

    End Sub

    ' *************************************************************
    '  FUNCTION :	ReadLine() as string
    '   INPUT  :	sInputFile as string,  nStartPos as Integer
    '   RETURN :    String: An exp.
    ' ************************************************************
    Friend Function ReadLine(ByVal sInputFile As String, ByRef nStartPos As Integer) As String
        Dim nTemp As Integer = 0
        Return ReadLine(sInputFile, nStartPos, nTemp)
    End Function

    ''' <summary>
    ''' Returns the next logical line from nStartPos. Blank lines and whole-line comments are
    ''' skipped, a trailing comment is cut, and lines ending in "_" are joined. nStartPos moves past
    ''' the consumed CRLF and nLines counts skipped lines. A line is returned only when a CRLF ends
    ''' it, so a last line without one yields Nothing.
    ''' </summary>
    Friend Function ReadLine(ByVal sInputFile As String, ByRef nStartPos As Integer, ByRef nLines As Integer) As String

        Dim nEnd As Integer
        Dim sRead As String = Nothing
        Dim sElement As String
        Dim nCommentPos As Integer

        'check the end of file 
        If nStartPos > sInputFile.Length - 1 Then Return Nothing

        'initialize the sElement string
        sElement = "  "
        ' sElement starts with two spaces; ReformatString later reduces the padding to one space
        ' at each end.
        While True

            nEnd = sInputFile.IndexOf(vbCrLf, nStartPos)

            If nEnd >= nStartPos Then
                sRead = sInputFile.Substring(nStartPos, nEnd - nStartPos)
            End If

            'no endl found after this line
            If nEnd = -1 Then
                Return Nothing
            End If

            'if sRead contains only Space
            While (nEnd = nStartPos OrElse (nEnd <= nStartPos + 2 OrElse sRead.Trim.Length = 0)) AndAlso
              (sRead Is Nothing OrElse sRead.Trim.Length = 0)

                If nEnd - nStartPos = 1 Then

                    nStartPos = nEnd
                Else
                    nStartPos = nEnd + 2
                    nLines = nLines + 1
                End If

                nEnd = sInputFile.IndexOf(vbCrLf, nStartPos)

                If nEnd = -1 Then
                    Return Nothing
                End If

                sRead = sInputFile.Substring(nStartPos, nEnd - nStartPos)

            End While

            If nEnd > 0 Then
                'union two strings

                sElement = sElement & sInputFile.Substring(nStartPos, nEnd - nStartPos)
                'if the line is a comment line
                nCommentPos = sElement.Trim.IndexOf("'")

                If nCommentPos <> -1 Then

                    If nCommentPos = 0 Then

                        nLines = nLines + 1
                        nStartPos = nEnd + 2
                        sElement = ReadLine(sInputFile, nStartPos, nLines)

                        If sElement Is Nothing Then
                            Return Nothing
                        Else
                            ' nEnd + 2 below then equals the position the recursive call left in
                            ' nStartPos.
                            nEnd = nStartPos - 2
                        End If

                    Else
                        ' nCommentPos was found on the trimmed text, so the cut is taken from the
                        ' trimmed text as well.
                        sElement = sElement.Trim.Substring(0, nCommentPos)
                    End If

                End If

                'remove two blank spaces 
                sElement = ReformatString(sElement)
            Else
                'no endl found after this line
                Return Nothing
            End If

            'Move the start position ahead
            nStartPos = nEnd + 2

            'if the element is a whole line and ends with a slash _, replace it with a space
            If sElement.Length >= 2 AndAlso CStr(sElement.Chars(sElement.Length - 2)) = "_" Then
                ' After ReformatString the text ends in one space, so a continuation "_" sits at
                ' Length - 2. " a = b _" loses its "_" and the next line is appended.
                sElement = Left(sElement, sElement.Length - 2) & " "
            Else
                Exit While
            End If

        End While

        Return sElement

    End Function

    ' *************************************************************
    ' FUNCTION CountLines(byval sCode as string) as integer
    ' ************************************************************
    Friend Function CountLines(ByVal sCode As String) As Integer

        Dim nCount As Integer = 0
        Dim nLine As Integer = 0

        If sCode Is Nothing OrElse sCode.Length = 0 Then Return 0

        ' The result is the number of CRLF pairs, or 1 when there are none. "a" and "a" CRLF "b"
        ' both give 1; a text ending in its second CRLF gives 2.
        nCount = sCode.IndexOf(vbCrLf, nCount)

        If nCount = -1 Then
            nLine = 1
        End If

        While nCount <> -1
            nLine = nLine + 1
            nCount = sCode.IndexOf(vbCrLf, nCount + 2)
        End While

        Return nLine

    End Function

    '***************************************************************************
    '   
    'FUNCTION : ReformatString(ByVal SExp As String) As String
    '		PURPOSE: pads the string with a leading and trailing blank space
    '                and replaces double blank spaces by single ones
    '			USAGE: SExp = ReformatString(sExp)
    ' ****************************************************************************
    Friend Shared Function ReformatString(ByVal SExp As String) As String

        ' "x   y" becomes " x y ".
        SExp = " " & SExp & " "
        SExp = CParserUtils.ReplaceString(SExp, "  ", " ")
        Return SExp

    End Function

    ' FUNCTION : ReplaceString(sString as String, ssReplaceed as string, sReplaceWith as string)
    ' ****************************************************************************
    Friend Shared Function ReplaceString(ByVal sOriString As String, ByVal sReplaced As String, ByVal sReplaceWith As String) As String

        Dim nLenStr As Integer
        Dim nLen As Integer

        ' Replaces repeatedly until the length stops changing, so runs collapse fully: "a    b"
        ' with "  " to " " gives "a b". A replacement that contains sReplaced grows the string
        ' each round and never stops.
        nLenStr = sOriString.Length

        While nLen <> nLenStr
            nLenStr = sOriString.Length
            sOriString = sOriString.Replace(sReplaced, sReplaceWith)
            nLen = sOriString.Length
        End While

        Return sOriString

    End Function
    Friend Shared Function LoadFile(ByVal sPath As String) As String

        Dim sr As System.IO.StreamReader
        Dim sTmp As String = Nothing

        ' File.OpenText reads the file as UTF-8.
        sr = System.IO.File.OpenText(sPath)
        sTmp = sTmp & sr.ReadToEnd()
        sr.Close()

        Return sTmp

    End Function

    ' *************************************************************
    ' FUNCTION:	 CodeHelper(ByVal sStr As String) As String
    ' BODY:    adds tab in front of the string and a new line at the end
    ' ************************************************************
    Friend Function CodeHelper(ByVal sStr As String) As String

        Return vbTab & sStr & vbCrLf

    End Function

    ' *************************************************************
    ' FUNCTION:	    StripOffChars(ByVal line As String, ByVal bOneLevel As Boolean) As String
    ' BODY:  
    '  FRONT AND BACK: remove the numbers, symbols, etc from the front and the end of the line
    ' RETURNS: the line from the first letter or _ of the line to the last alphanumeric char of the line
    ' INPUT PARAMETER : line
    ' ************************************************************
    Friend Function StripOffChars(ByVal sLine As String, ByVal bOneLevel As Boolean) As String

        Dim cAfterStrip As Char

        ' "(-abc1)" becomes "abc1". The front keeps "_" but the end drops it, so "_x_" gives "_x".
        ' With bOneLevel at most one character goes from each end: "((a))" gives "(a)".
        sLine = sLine.Trim

        If sLine Is Nothing OrElse sLine.Length = 0 Then Return sLine

        'look at the symbol in front of the expression
        cAfterStrip = sLine.Chars(0)

        'remove the symbol or number in front of the expression
        While Not Char.IsLetter(cAfterStrip) AndAlso cAfterStrip <> "_"c

            ' A single remaining character is kept even when it is not a letter.
            If sLine.Length <= 1 Then Exit While

            sLine = Right(sLine, sLine.Length - 1)

            cAfterStrip = sLine.Chars(0)

            If bOneLevel Then Exit While

        End While

        'look at the symbol after the expression
        cAfterStrip = sLine.Chars(sLine.Length - 1)

        'remove the symbol in the end of the expression
        While Not Char.IsLetterOrDigit(cAfterStrip)

            If sLine.Length <= 1 Then Exit While

            sLine = Left(sLine, sLine.Length - 1)
            cAfterStrip = sLine.Chars(sLine.Length - 1)

            If bOneLevel Then Exit While

        End While

        Return sLine

    End Function

    ' *************************************************************
    ' OVERLOAD: AddToErrors(ByVal sExp As String, ByVal sDesc As String, ByVal nLineNum As Integer)
    ' ************************************************************
    Friend Sub AddToErrors(ByVal sExp As String, ByVal sDesc As String, ByVal nLineNum As Integer)
        AddToErrors(sExp, sDesc, nLineNum, False)
    End Sub

    ' *************************************************************
    ' FUNCTION:	   AddToErrors(ByVal sExp As String, ByVal sDesc As String, ByVal nLineNum As Integer, ByVal bFunction As Boolean)
    ' BODY:        adds on to the error list of the collection when errors are located.
    '              If nLineNum is not given, the original lines containing sExp are searched
    '              and their line numbers are reported.
    '              The same error is not added twice for the same line.
    ' ************************************************************
    Friend Sub AddToErrors(ByVal sExp As String, ByVal sDesc As String, ByVal nLineNum As Integer, ByVal bFunction As Boolean)

        ' Entries read 'Line:12;"expr", desc'. An entry is skipped when an existing one already
        ' holds both the first line number followed by ";" and the description.
        Dim nCount As Integer
        Dim key As String = Nothing
        Dim asLineNums() As String
        Dim sErr As String
        Dim bAdd As Boolean = True
        Dim nTempLineNum As Integer
        Dim bMatch As Boolean

        If nLineNum > 0 Then

            'display line number instead of function names to the user.
            sErr = "Line:" & nLineNum & ";"
            ' Generated array variable names are not shown to the user; only the description
            ' follows the line number.
            If Not sExp Is Nothing AndAlso sExp.Length > 0 AndAlso InStr(sExp, LANGARRVAR, CompareMethod.Text) = 0 Then
                sErr = sErr & """" & sExp & """, " & sDesc
            Else
                sErr = sErr & " , " & sDesc
            End If

            'set the line number to locate the lines with errors.
            nTempLineNum = nLineNum

        Else

            'looking for key whose value is numOfLines
            For Each key In moOriFile.Keys

                ' With no line number given, the original lines are searched and lines starting
                ' with "'" are skipped. bFunction looks for a call being assigned, "=name(" with
                ' spaces removed. Either side may also be compared after ReverseBack.
                If bFunction Then
                    bMatch = Not key.Trim.StartsWith("'") AndAlso
                      (InStr(key.Replace(" ", "").Trim, "=" & sExp & "(", CompareMethod.Text) > 0 OrElse
                      InStr(ReverseBack(key).Replace(" ", "").Trim, "=" & ReverseBack(sExp).Trim & "(", CompareMethod.Text) > 0)
                Else

                    bMatch = Not key.Trim.StartsWith("'") AndAlso
                       (InStr(key, sExp, CompareMethod.Text) > 0 OrElse
                       InStr(ReverseBack(key).Trim, ReverseBack(sExp).Trim, CompareMethod.Text) > 0)
                End If

                If bMatch Then

                    'The original line numbers of the first matching line are returned as the result.
                    asLineNums = Split(CStr(moOriFile(key)), "|", , CompareMethod.Text)

                    'display line number instead of function names to the user.
                    sErr = "Line:"
                    ' moOriFile values are one line number or several joined by "|", e.g. "3|7".
                    ' The first is used for the duplicate check.
                    nTempLineNum = CInt(asLineNums(0))

                    For nCount = 0 To asLineNums.Length - 1
                        sErr = sErr & CInt(asLineNums(nCount)) & ";"
                    Next

                    sErr = sErr & """" & sExp & """, " & sDesc

                    For nCount = 0 To moErrors.Count - 1

                        If (InStr(CStr(moErrors(nCount)), ":" & CStr(nTempLineNum) & ";", CompareMethod.Text) = 0 AndAlso
                          InStr(CStr(moErrors(nCount)), ";" & CStr(nTempLineNum) & ";", CompareMethod.Text) = 0) OrElse
                          InStr(CStr(moErrors(nCount)), sDesc, CompareMethod.Text) = 0 Then

                            bAdd = True
                        Else
                            bAdd = False
                            Exit For
                        End If

                    Next

                    If bAdd Then
                        moErrors.Add(sErr)
                        Return
                    Else
                        Return
                    End If
                End If

            Next

            'the original code has been changed. Find the original lines which contain the expression.
            asLineNums = FindOriLines(sExp)

            'there are no errors generated by the parser
            If asLineNums.Length = 0 Then Return

            'display line number instead of function names to the user.
            sErr = "Line "
            nTempLineNum = CInt(asLineNums(0))

            For nCount = 0 To asLineNums.Length - 1
                sErr = sErr & CInt(asLineNums(nCount)) & ", "
            Next

            sErr = sErr & """" & sExp & """, " & " " & sDesc

        End If

        For nCount = 0 To moErrors.Count - 1

            If (InStr(CStr(moErrors(nCount)), ":" & CStr(nTempLineNum) & ";", CompareMethod.Text) = 0 AndAlso
              InStr(CStr(moErrors(nCount)), ";" & CStr(nTempLineNum) & ";", CompareMethod.Text) = 0) OrElse
              InStr(CStr(moErrors(nCount)), sDesc.Trim, CompareMethod.Text) = 0 Then

                bAdd = True
            Else
                bAdd = False
                Exit For
            End If

        Next

        'for unique errors
        If bAdd Then moErrors.Add(sErr)

    End Sub

    ' *************************************************************
    ' FUNCTION:    FindOriLines(ByVal sExp As String) As String()
    ' ************************************************************
    Private Function FindOriLines(ByVal sExp As String) As String()
        'If internal variable is involved, we need to reverse back lines to find the right line numbers.

        'declear an empty string array
        Dim asLineNums(-1) As String
        Dim sReverse As String
        Dim key As String

        sExp = sExp.Trim

        ' Internal array variables are first turned back into their function call through
        ' moExpFunc.
        If InStr(sExp, LANGARRVAR, CompareMethod.Text) > 0 Then
            sReverse = FindFnCallByInternalVariable(sExp)
            sReverse = ReverseBack(sReverse).Trim
        Else
            sReverse = ReverseBack(sExp).Trim
        End If

        'search based on original code.
        For Each key In moOriFile.Keys

            ' The expression is tried as given and after ReverseBack, then both again with spaces
            ' removed. Hashtable order is not defined, so when several lines match, any one of
            ' them may be returned.
            If InStr(key, sExp.Trim, CompareMethod.Text) > 0 OrElse
              InStr(key, sReverse.Trim, CompareMethod.Text) > 0 OrElse
              InStr(key.Replace(" ", ""), sExp.Replace(" ", "").Trim, CompareMethod.Text) > 0 OrElse
              InStr(key.Replace(" ", ""), sReverse.Replace(" ", "").Trim, CompareMethod.Text) > 0 Then

                asLineNums = Split(CStr(moOriFile(key)), "|", , CompareMethod.Text)

                Return asLineNums

            End If

        Next

        Return asLineNums

    End Function

    ' *************************************************************
    ' FUNCTION:	FindFnCallByInternalVariable(ByVal sExp As String) As String
    ' BODY:
    ' ************************************************************
    Private Function FindFnCallByInternalVariable(ByVal sExp As String) As String

        Dim sFunc As String
        Dim sVar As String
        Dim nTemp As Integer

        ' Replaces the first stored value found in sExp with its key, trying entries in sorted key
        ' order. sExp comes back unchanged when nothing matches or no table is set.
        If moExpFunc Is Nothing Then Return sExp

        For nTemp = 0 To moExpFunc.Count - 1
            sFunc = CStr(moExpFunc.GetByIndex(nTemp)).Trim

            If InStr(sExp, sFunc, CompareMethod.Text) > 0 Then
                sVar = CStr(moExpFunc.GetKey(nTemp)).Trim
                sExp = sExp.Replace(sFunc, sVar)
                Return sExp
            End If

        Next

        Return sExp

    End Function
    ' *************************************************************
    '   FUNCTION  :	InitLineNumberAndCheckReturn(String sFile, String sConvtFile) as Boolean
    ' ************************************************************
    Friend Function InitLineNumberAndCheckReturn(ByVal sFile As String, ByVal sConvtFile As String) As Boolean

        ' Rebuilds moOriFile (line text to line numbers) and moSortedOriFile (line number to text)
        ' from sFile. Returns True when any line starts with "return". Numbering starts at 1, and
        ' only CRLF-terminated lines are recorded.
        Dim nOpenPos As Integer = Nothing, nClosePos As Integer = Nothing, nComment As Integer
        Dim nLineNum As Integer, sTmp As String
        Dim nInd As Integer, nJoined As Integer
        Dim bRet As Boolean = False

        'initial value for line number
        nLineNum = 0
        Me.mbIIFFlag = False
        nInd = 0

        'clear the container to store the information for extra lines
        moExtraLines.Clear()

        'add all lines into hashtable and sortedLists; and store the ori line number array
        If moOriFile Is Nothing Then
            moOriFile = New Hashtable(New CaseInsensitiveHashCodeProvider, New CaseInsensitiveComparer)
        Else
            moOriFile.Clear()
            moSortedOriFile.Clear()
        End If

        nOpenPos = sFile.IndexOf(vbCrLf, nOpenPos)

        Dim nClosePos2 As Integer = Nothing
        nClosePos2 = sConvtFile.IndexOf(vbCrLf, nClosePos2)

        Do While nOpenPos <> -1

            sTmp = ""
            nLineNum = nLineNum + 1
            nInd = nInd + 1

            'if success
            If nOpenPos <> nClosePos Then

                ' Reached only for a non-empty line. An empty line (CRLF straight after the
                ' previous one) is recorded only in moSortedOriFile, as "".
                sTmp = sFile.Substring(nClosePos, nOpenPos - nClosePos)
                sTmp = sTmp.Trim

                If sTmp.Trim.EndsWith("_") Then
                    ' A continued line is joined by ReadLine, which moves nClosePos past all its
                    ' pieces; nOpenPos is set so the next step resumes there.
                    nJoined = nClosePos
                    sTmp = ReadLine(sFile, nClosePos)
                    sTmp = sTmp.Trim
                    nOpenPos = nClosePos - 2
                    nJoined = CountLines(sFile.Substring(nJoined, nClosePos - nJoined)) - 1
                End If

                nComment = sTmp.IndexOf("'")

                ' A comment is cut only when "'" comes after the first character, so a whole-line
                ' comment keeps its "'" and later searches skip it by that mark.
                If nComment > 0 Then sTmp = sTmp.Substring(0, nComment)

                sTmp = sTmp.Trim

                If sTmp.ToLower.StartsWith("return") Then bRet = True

                'add lines into a hashtable for the original lines.
                If Not moOriFile.ContainsKey(sTmp) Then
                    ' The first line number is stored as an Integer. A repeat turns the value into
                    ' text such as "3|7", in ascending order because lines are read in order.
                    moOriFile.Add(sTmp, nLineNum)
                Else
                    'the order of line number has to be from smallest to biggest.
                    moOriFile(sTmp) = CStr(moOriFile(sTmp)) & "|" & CStr(nLineNum)
                End If

            End If

            'add lines into a sortedlist for the original lines. this method is called anyway.
            moSortedOriFile.Add(nLineNum, sTmp)
            ' Each further physical line of a continued line keeps its own number with a blank entry.
            Do While nJoined > 0
                nLineNum = nLineNum + 1
                moSortedOriFile.Add(nLineNum, "")
                nJoined = nJoined - 1
            Loop

            ' moSortedOriFile gets one entry per line, so its keys run 1, 2, 3 ... without gaps.
            ' GetEndLineForInequation reads line n at index n - 1.
            nClosePos = nOpenPos + 2
            nOpenPos = sFile.IndexOf(vbCrLf, nOpenPos + 2)

        Loop

        Return bRet

    End Function

    ' *************************************************************
    '  SUBROUTINE :   AddExtraLines(ByRef nTemp As Integer)
    '   PURPOSE  :    add three blank lines to the sorted original lines collection
    ' ************************************************************
    Private Sub AddExtraLines(ByRef nTemp As Integer)

        Dim nCount As Integer = 0

        ' Adds exactly three blank entries: nTemp 10 adds keys 11, 12 and 13 and leaves nTemp at
        ' 13.
        Do

            nTemp = nTemp + 1
            moSortedOriFile.Add(nTemp, " ")
            nCount = nCount + 1

        Loop While nCount <= 2

    End Sub

    ' *************************************************************
    '  FUNCTION  : UpdateConvertedFile(ByVal sKey As String, ByVal sValue As String)
    '   PURPOSE  :    Update the hash table, moConvFile
    ' ************************************************************
    Friend Sub UpdateConvertedFile(ByVal sKey As String, ByVal sValue As String)

        sKey = sKey.Trim
        sValue = sValue.Trim

        ' A value already present in the stored text, as a substring and ignoring case, is not
        ' added again.
        If moConvFile.ContainsKey(sKey) Then
            If InStr(CStr(moConvFile(sKey)), sValue, CompareMethod.Text) = 0 Then
                moConvFile(sKey) = CStr(moConvFile(sKey)) & sValue & "|"
            End If
        Else
            moConvFile.Add(sKey, sValue)
        End If

    End Sub

    ' *************************************************************
    ' FUNCTION:	    addVars( byref asVars() as string, byref oVars as array)
    ' BODY:   Adds the Array elements into oVars ArrayList if that element is not 
    '         an empty String or a String containing ","
    ' ************************************************************
    Friend Sub addVars(ByVal asVars() As String, ByRef oVars As ArrayList)

        Dim nCount As Integer

        For nCount = 0 To asVars.Length - 1
            ' Only entries that are exactly "" or "," are skipped; the others are trimmed on the
            ' way in.
            If asVars(nCount) <> "" AndAlso asVars(nCount) <> "," Then

                oVars.Add(asVars(nCount).Trim)
            End If
        Next

    End Sub

    ' *************************************************************
    ' FUNCTION:	    addToVars(byref asVars() as string, oVars as arraylist)
    ' BODY:  
    '  Adds the contents of oVars to asVars 
    ' ************************************************************
    Friend Sub addToVars(ByRef asVars() As String, ByVal oVars As ArrayList)

        Dim nCount As Integer, nTemp As Integer
        Dim sVarName As String
        Dim nFound As Integer

        'empty params
        If oVars.Count = 0 Then Exit Sub

        Dim nLength As Integer

        If asVars Is Nothing Then
            nLength = 0
        Else
            nLength = asVars.Length
        End If

        ' asVars grows by exactly oVars.Count slots; when it is Nothing, ReDim Preserve creates a
        ' new array.
        ReDim Preserve asVars(nLength - 1 + oVars.Count)

        'these variables can not be in asVars already.
        For nCount = nLength To asVars.Length - 1

            asVars(nCount) = ""
            sVarName = RemoveParentheses(CStr(oVars(nTemp)), False)
            nFound = Array.IndexOf(asVars, sVarName, 0, nLength)

            If nFound < 0 Then
                asVars(nCount) = CStr(oVars(nTemp)).Trim
            Else
                asVars(nFound) = CStr(oVars(nTemp)).Trim
            End If

            nTemp = nTemp + 1

        Next

    End Sub

    ' *************************************************************
    ' FUNCTION:	    RemoveParentheses(ByVal sStr As String, ByVal bSquare As Boolean) As String
    ' BODY:  removes parentheses, otherwise the string is returned unchanged
    ' ************************************************************
    Friend Function RemoveParentheses(ByVal sStr As String, ByVal bSquare As Boolean) As String
        Return RemoveParentheses(sStr, bSquare, Nothing)
    End Function

    ' *************************************************************
    ' FUNCTION:	    removeParentheses(str as string, bSquare as boolean, [sTail as string])
    ' BODY:   removes parentheses, otherwise the string is returned unchanged
    '         if the string starts with a name, the part from the opening bracket on is returned in sTail
    ' ************************************************************
    Friend Function RemoveParentheses(ByVal sStr As String, ByVal bSquare As Boolean, ByRef sTail As String) As String

        ' "ABC(1)" returns "ABC" with sTail "(1)", and "(a)" returns "a". Text without the opening
        ' bracket, or with "(" but no ")", comes back trimmed. sTail is written only when a name
        ' comes before the bracket. With bSquare the text must end in "]" to be changed.
        Dim nIndex As Integer
        Dim sBrackets As String
        sStr = sStr.Trim()

        If bSquare Then
            sBrackets = GetBracketType(enumBracketType.enumSquare)
        Else
            sBrackets = GetBracketType(enumBracketType.enumParenthesis)
        End If

        Dim oParens() As String = Split(sBrackets, "|", , CompareMethod.Text)

        nIndex = sStr.IndexOf(oParens(0))
        If nIndex = -1 Then
            Return sStr
        End If

        If sStr.LastIndexOf(oParens(1)) <> sStr.Length - 1 AndAlso bSquare Then
            Return sStr
        End If

        If nIndex > 0 Then
            sTail = sStr.Substring(nIndex).Trim
            sStr = sStr.Substring(0, nIndex).Trim
        ElseIf nIndex = 0 Then

            If sStr.IndexOf(oParens(1)) = -1 Then
                Return sStr
            Else
                sStr = sStr.Substring(1, sStr.LastIndexOf(oParens(1)) - 1)
            End If
        Else
            sTail = ""
        End If

        Return sStr

    End Function

    ' *************************************************************
    ' FUNCTION:	GetBarNum(ByVal sVarOperand As String, ByVal sLoopVar As String, ByVal nLineNum As Integer) As String
    ' BODY:  
    ' ************************************************************
    Friend Function GetBarNum(ByVal sVarOperand As String, ByVal sLoopVar As String, ByVal nLineNum As Integer) As String
        Return GetBarNum(sVarOperand, True, sLoopVar, nLineNum)
    End Function

    ' *************************************************************
    ' FUNCTION:    GetBarNum(sVarOperand as string,  bSquare as boolean, sLoopVar as string, nLineNum as integer) as string
    ' BODY:
    '	returns the bar number between the brackets of sVarOperand.
    '   Never allow barnumbers of 0 value or less, but allow variables and array variables.
    ' ************************************************************
    Friend Function GetBarNum(ByVal sVarOperand As String, ByVal bSquare As Boolean, ByVal sLoopVar As String, ByVal nLineNum As Integer) As String

        ' Returns the text inside the first bracket pair. A positive integer or a name comes back
        ' as written, and an array element listed in moArrVarNamesList gets its index replaced by
        ' sLoopVar. Zero, a negative number, malformed content, or a call holding + - * / \ logs
        ' an error and returns Nothing. No bracket returns Nothing without an error.
        Dim nStartPos As Integer
        Dim nEndPos As Integer
        Dim nContent As Integer
        Dim sBarNum As String
        Dim sOpen As String, sClose As String

        sOpen = CStr(IIf(bSquare, "[", "("))
        sClose = CStr(IIf(bSquare, "]", ")"))

        nStartPos = sVarOperand.IndexOf(sOpen)

        If nStartPos <> -1 Then

            nEndPos = sVarOperand.IndexOf(sClose)

            If nEndPos = -1 Then
                'error: there is no closing tag.
                AddToErrors(sVarOperand, "Missing Closing " & sClose, nLineNum)
                Return Nothing
            Else

                'gets the string between nStartPos and nEndPos
                sBarNum = sVarOperand.Substring(nStartPos + 1, nEndPos - nStartPos - 1)

                ' IsNumeric accepts values that Integer.Parse rejects: "[1.5]" lands in
                ' FormatException and "[99999999999]" in OverflowException.
                If IsNumeric(sBarNum) Then
                    Try
                        nContent = Integer.Parse(sBarNum)
                        If nContent > 0 Then
                            Return sBarNum
                        End If
                    Catch ex As FormatException
                        AddToErrors("[" & sBarNum & "]", "[" & sBarNum & "] contains invalid value", nLineNum)
                        Return Nothing
                    Catch ex As OverflowException
                        AddToErrors("[" & sBarNum & "]", "[" & sBarNum & "] contains overflow value", nLineNum)
                        Return Nothing
                    Catch ex As ArithmeticException
                        AddToErrors("[" & sBarNum & "]", "[" & sBarNum & "] contains invalid arighmetic expression", nLineNum)
                        Return Nothing
                    End Try
                Else
                    ' Content with no letter or "$", such as "[+]", cannot be a bar number.
                    If FindTheFirstLetter(sBarNum) < 0 Then
                        AddToErrors(sBarNum, "Invalid bar number", nLineNum)
                        Return Nothing
                    End If
                    If sBarNum.IndexOf("(") <> -1 Then
                        Dim sTempStr As String = RemoveParentheses(sBarNum, False)
                        If sTempStr.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c, "\"c}) = -1 AndAlso
                          Not moArrVarNamesList Is Nothing Then
                            If moArrVarNamesList.ContainsKey(sTempStr) Then
                                sBarNum = ReplaceArrayVariable(sBarNum, sLoopVar)
                                Return sBarNum
                            End If
                        Else
                            AddToErrors("", "No function used in bar number", nLineNum)
                            Return Nothing
                        End If
                    Else
                        Return sBarNum
                    End If

                End If

                'barnumber is not correct
                AddToErrors(sVarOperand, "Missing Closing " & sClose, nLineNum)
                Return Nothing

            End If
        Else
            'no bracket found
            Return Nothing

        End If

    End Function
    ' *************************************************************
    ' FUNCTION: ReplaceFirstFound()
    '
    ' BODY:  Replaces the first found instance of sOld in a string with sNew
    ' ************************************************************
    Friend Function ReplaceFirstFound(ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String) As String

        Dim nReplaceIndex As Integer

        ' IndexOf is case-sensitive here. ReplacePartOfString lower-cases the text from the start
        ' through the match before replacing.
        nReplaceIndex = sOriExp.IndexOf(sOld)

        If Not (nReplaceIndex = -1) Then
            sOriExp = CParserUtils.ReplacePartOfString(0, nReplaceIndex + sOld.Length, sOriExp, sOld, sNew)
        End If

        Return sOriExp

    End Function
    ' *************************************************************
    ' FUNCTION:	replaceCombinedOperators(ByVal sExp As String) As String
    ' BODY:   replaces combined operators and returns string with normal operators
    ' Converts for example  abc += 10 to abc = abc + 10
    ' RETURNS:  the string with the combined operator replaced with normal operators
    ' ************************************************************
    Friend Function ReplaceCombinedOperators(ByVal sExp As String) As String

        Dim sOpts() As String = {"+=", "-=", "*=", "/="}
        Dim nCount As Integer, nOpt As Integer
        Dim sFront As String, sFoot As String = Nothing, sHead As String, sTail As String

        For nCount = 0 To sOpts.Length - 1

            ' Only the first kind found, in the order += -= *= /=, is rewritten, once per call: "x
            ' += 10" gives " x = x + 10 ".
            nOpt = sExp.IndexOf(sOpts(nCount))

            If Not (nOpt = -1) Then
                sHead = " " & sExp.Substring(0, nOpt).Trim
                'sTail is the string right side to the current combined operator.
                sTail = Right(sExp, sExp.Length - nOpt - 2).Trim

                'get the name of the variable on the left side of combined operator
                If sHead.IndexOf(":"c) = -1 Then
                    ' sHead starts with a space, so LastIndexOf always finds one, and the name is
                    ' the last word before the operator.
                    sFront = sHead.Substring(0, sHead.LastIndexOf(" "c))
                    sHead = sHead.Substring(sHead.LastIndexOf(" "c)).Trim
                Else
                    'if the head contains a statement separator
                    sFront = sHead.Substring(0, sHead.LastIndexOf(":"c) + 1)
                    sHead = sHead.Substring(sHead.LastIndexOf(":"c) + 1).Trim
                End If

                ' Text after a ":" belongs to the next statement and is carried over unchanged in
                ' sFoot.
                If sTail.IndexOf(":"c) <> -1 Then
                    sFoot = sTail.Substring(sTail.IndexOf(":"c))
                    sTail = sTail.Substring(0, sTail.IndexOf(":"c)).Trim
                End If

                Select Case sOpts(nCount)

                    Case "+="
                        sTail = sHead & " + " & sTail
                    Case "-="
                        sTail = sHead & " - " & sTail
                    Case "*="
                        sTail = sHead & " * " & sTail
                    Case "/="
                        sTail = sHead & " / " & sTail

                End Select


                sExp = sFront & " " & sHead & " = " & sTail & " " & sFoot

                Return sExp

            End If

        Next
        Return sExp

    End Function

    ' *************************************************************
    ' FUNCTION        :	ParseExpWithSep
    'BODY: 
    '	splits the expression by the separator sSep, but not inside a pair of
    '   parentheses or curly brackets.
    'Step 1. locate and check if open/close parentheses/brackets match
    'Step 2. Address 2 cases -- expression within parantheses, expression  between 2 separators, but not inside a pair of parantheses.
    ' Case.1 there is no closing tag, or there is no opening before the next closing.
    ' Case.2 there is no closing, or the closing tag is followed by a symbol.
    ' *************************************************************
    Friend Function ParseExpWithSep(ByVal sExp As String, ByVal sSep As String, ByVal nLineNum As Integer) As String()

        Dim nClose As Integer, nOpen As Integer, nComm As Integer
        Dim alTemp As New ArrayList
        Dim asParams As String() = Nothing
        Dim acOpenBrackets() As Char = New Char() {"("c, "{"c}

        ' Outer parentheses that close at the very end are removed first, so "(a, b)" splits into
        ' "a" and " b".
        sExp = RemoveOuterParentheses(sExp, True).Trim
        nOpen = sExp.IndexOfAny(acOpenBrackets)
        nComm = InStr(1, sExp, sSep, CompareMethod.Text) - 1

        If nOpen = -1 OrElse nComm = -1 Then
            ' Without any "(" or "{", or without a separator, a plain split is returned and its
            ' pieces are not trimmed.
            asParams = Split(sExp, sSep, , CompareMethod.Text)
            Return asParams
        End If

        'eg sExp = "test, iif((8+9), a, 200)"
        Dim enumBrackets As enumBracketType = DetermineBracketType(sExp(nOpen))
        Dim sContent As String
        Dim nStart As Integer, nTempStart As Integer

        ' nTempStart is ByRef and keeps whatever FindClosingPosition reports; it is reused for
        ' each later bracket.
        nClose = FindClosingPosition(sExp, nTempStart, enumBrackets)

        ' An unclosed bracket logs an error and returns Nothing.
        If nClose = -1 Then
            AddToErrors(sExp, "Missing closing bracket or parentheis", nLineNum)
            Return Nothing
        End If

        While nComm <> -1

            If nOpen = -1 Then

                sContent = sExp.Substring(nStart + 1, nComm - nStart - 1)
                alTemp.Add(sContent)
                nStart = nComm
                nComm = InStr(nComm + 2, sExp, sSep, CompareMethod.Text) - 1

            ElseIf nComm < nClose AndAlso nComm > nOpen Then
                nComm = InStr(nComm + 2, sExp, sSep, CompareMethod.Text) - 1
            Else

                If nComm > nClose Then
                    nOpen = sExp.IndexOfAny(acOpenBrackets, nClose)
                    If nOpen > nComm OrElse nOpen = -1 Then
                        sContent = sExp.Substring(CInt(IIf(nStart = 0, nStart, nStart + 1)), CInt(IIf(nStart = 0, nComm, nComm - nStart - 1)))
                        alTemp.Add(sContent)
                        nStart = nComm
                        nComm = InStr(nComm + 2, sExp, sSep, CompareMethod.Text) - 1
                    Else
                        nOpen = sExp.IndexOfAny(acOpenBrackets, nClose)
                        enumBrackets = DetermineBracketType(sExp(nOpen))
                        nClose = FindClosingPosition(sExp, nTempStart, enumBrackets)

                        If nClose = -1 Then
                            AddToErrors(sExp, "Missing Closing Bracket", nLineNum)
                            Return Nothing
                        End If
                    End If
                Else

                    '   Case.1 there is no closing tag, or there is no opening before the next closing.
                    sContent = sExp.Substring(CInt(IIf(nStart = 0, nStart, nStart + 1)), CInt(IIf(nStart = 0, nComm, nComm - nStart - 1)))
                    alTemp.Add(sContent)
                    nStart = nComm
                    nComm = InStr(nComm + 2, sExp, sSep, CompareMethod.Text) - 1

                End If

            End If

            'Break when there are no more separators
            If nComm = -1 Then

                If nStart = 0 Then
                    sContent = sExp.Substring(nStart)
                Else
                    sContent = sExp.Substring(nStart + sSep.Length)
                End If

                alTemp.Add(sContent)
                Exit While
            End If

        End While

        addToVars(asParams, alTemp)
        Return asParams

    End Function

    ' *************************************************************
    ' FUNCTION: DetermineBracketType(ByVal nChar As Char) As enumBracketType
    ' *************************************************************
    Private Function DetermineBracketType(ByVal nChar As Char) As enumBracketType

        ' Any other character falls through and returns the default value, enumSquare (0).
        Select Case nChar

            Case "("c, ")"c
                Return enumBracketType.enumParenthesis

            Case "["c, "]"c
                Return enumBracketType.enumSquare

            Case "{"c, "}"c
                Return enumBracketType.enumCurly

        End Select

    End Function

    ' *************************************************************
    ' FUNCTION    :	returnEmptyBracket(ByVal sExp As String) As String
    ' BODY: if the expression does not begin with "(", the part before the parentheses is removed;
    '       then the digits in the remaining expression are removed.
    ' ************************************************************
    Friend Function ReturnEmptyBracket(ByVal sExp As String) As String

        Dim oRegEx As New Regex("[\d]")

        sExp = sExp.Trim()

        'keep the parentheses and the elements inside the parentheses
        If sExp.Chars(0) <> "("c Then
            ' sExp is passed as sTail, so it receives the part from the "(" on: "abc(12, x3)"
            ' becomes "(12, x3)" and then "(, x)". Without a "(" it is left as it is.
            RemoveParentheses(sExp, False, sExp)
        End If

        'if the first letter is open parentheses. 
        If sExp.Chars(0) = "("c Then
            sExp = oRegEx.Replace(sExp, "")
        End If

        Return sExp.Trim

    End Function

    ' *************************************************************
    ' FUNCTION	:   ReplaceArrayVariable(ByVal sArrVar As String, ByVal sLoopVar As String, ByVal sBar As String) As String
    ' BODY  :     Receives a string with an array variable and returns a string with the index
    '             inside the parentheses replaced with the loop variable.
    ' EXAMPLE:    recieves("arr1(100)") and returns("arr1(i)")
    ' ************************************************************
    Friend Function ReplaceArrayVariable(ByVal sArrVar As String, ByVal sLoopVar As String) As String
        Return ReplaceArrayVariable(sArrVar, sLoopVar, Nothing)
    End Function

    Friend Function ReplaceArrayVariable(ByVal sArrVar As String, ByVal sLoopVar As String, ByVal sBar As String) As String

        Dim sTemp As String, sTail As String = Nothing

        ' sTail keeps the caller's Nothing when no name comes before "(", and then adds nothing
        ' below.
        sTemp = RemoveParentheses(sArrVar, False, sTail)
        If Not sTail Is Nothing AndAlso sTail.IndexOf("[") <> -1 AndAlso Not sBar Is Nothing Then
            sTail = RemoveParentheses(sTail, True)
        End If

        If sBar Is Nothing Then
            sArrVar = sTemp & "(" & sLoopVar & ")" & sTail
        Else
            ' With sBar the index becomes the loop variable minus sBar: loop variable "i" and sBar
            ' "2" give "(i-2)".
            sArrVar = sTemp & "(" & sLoopVar & "-" & sBar & ")" & sTail
        End If

        Return sArrVar.Trim

    End Function

    ' *************************************************************
    ' FUNCTION	:	FindTheMaxNumOfBars(ByVal sExpression As String, ByRef nBarNum As Integer,
    '  ByRef sBars As String, ByRef bFunction As Boolean) As Boolean
    ' BODY:
    ' PURPOSE       :	find the maximum bar number inside '[' and ']' for one variable.
    '                   Inside [] can be an expression, input variable or a number.
    '						If it is not a number, it is added to sBars.
    ' RETURNS : 		returns false if a bar number is invalid.
    ' ************************************************************
    Friend Function FindTheMaxNumOfBars(ByVal sExpression As String, ByRef nBars As Integer,
      ByRef sBars As String, ByRef bFunc As Boolean, ByVal nLineNum As Integer) As Boolean

        ' For "C[3] + H[n] + L[5]", nBars is 5, sBars is "n" and bFunc is False. A second distinct
        ' name, as in "[a] [b]", gives "a|b" and sets bFunc. A number below 1 returns False
        ' without logging; a parse failure logs and returns False.
        Dim nStartPos As Integer, nEndPos As Integer = Nothing
        Dim nContent As Integer
        Dim sContent As String

        bFunc = False
        nBars = 0
        sBars = Nothing

        Do While nStartPos < sExpression.Length

            ' Both searches start at nEndPos, one past the previous "]".
            nStartPos = sExpression.IndexOf("[", nEndPos)
            nEndPos = sExpression.IndexOf("]", nEndPos)

            If nStartPos = -1 OrElse nEndPos = -1 OrElse nEndPos < nStartPos Then Exit Do

            sContent = sExpression.Substring(nStartPos + 1, nEndPos - nStartPos - 1).Trim

            'case 1: barnumber is between [ ]

            If IsNumber(sContent) Then

                Try
                    nContent = Integer.Parse(sContent)
                Catch ex As FormatException
                    AddToErrors("[" & sContent & "]", "[" & sContent & "] contains invalud bar value",
                     nLineNum)
                    Return False
                Catch ex As OverflowException
                    AddToErrors("[" & sContent & "]", "[" & sContent & "] contains a overflow value",
                     nLineNum)
                    Return False
                Catch ex As ArithmeticException
                    AddToErrors("[" & sContent & "]", "[" & sContent & "] contains invalid arithemetic expression", nLineNum)
                    Return False
                End Try

                If nContent < 1 Then Return False

            Else

                ' Bar expressions are recorded for the loop-condition comparison only while
                ' NeedToCompareLoopCondition is set.
                If mbNeedToCompare Then AddVariableIntoLoopConditionList(sContent)

                If sBars Is Nothing Then
                    sBars = sBars & sContent
                ElseIf Not ContainsBar(sBars, sContent) Then
                    sBars = sBars & "|" & sContent
                    bFunc = True
                End If

            End If

            ' After a name, nContent still holds the last number, which cannot raise the maximum.
            If nBars < nContent Then nBars = nContent
            nEndPos = nEndPos + 1

        Loop

        Return True

    End Function

    ' *************************************************************
    ' FUNCTION    :	 containsBar(ByVal sBars As String, ByVal sNBars As String) As Boolean
    ' BODY  :            returns true if Bar is found in sBars else returns false
    ' ************************************************************
    Private Function ContainsBar(ByVal sBars As String, ByVal sNBars As String) As Boolean

        ' Delimiting with "|" keeps partial names from matching: "n" is not found in "n2|m".
        sBars = "|" & sBars & "|"

        If InStr(sBars, "|" & sNBars & "|", CompareMethod.Text) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ' *************************************************************
    ' FUNCTION    :	GetTheLargest(sBars as string, byref sFuncHead as string, byref sCode as string, byref nCounter as integer, bLang as boolean)
    '  BODY       :  Generates the code for the highest bar count function
    '                This method is used to create a parameterized function 
    '                that returns the largest number among the parameters.
    '                if bLang is true, the parameters are named with generated variable names.
    ' ************************************************************
    Friend Sub GetTheLargest(ByVal sBars As String, ByRef sFuncHead As String, ByRef sCode As String, ByRef nCounter As Integer, ByVal bLang As Boolean)

        ' One counter feeds both the function name and, with bLang, the parameter names. sBars
        ' "a|b" from nCounter 0 gives "_NAFunctionLang1Largest" with parameters _NAVar2 and
        ' _NAVar3 and leaves nCounter at 3. sFuncHead is the call "_NAFunctionLang1Largest( a,
        ' b)".
        nCounter = nCounter + 1

        Dim asBars() As String, nCount As Integer
        Dim sTempVars(), sfuncNameAndPrefix As String

        sfuncNameAndPrefix = FUNCNAME & CStr(IIf(bLang, "Lang" & nCounter, "Exp" & nCounter))
        'gets the bar numbers in the string
        asBars = Split(sBars, "|", , CompareMethod.Text)

        'builds two equally sized arrays to place the variables
        ReDim sTempVars(asBars.Length - 1)
        'initialize the variable to Nothing because the string has been appended to constantly
        sCode = Nothing

        If bLang Then
            sTempVars(0) = CParserUtils.TempVarName(nCounter, Not bLang, False)
            sCode = sCode & "Private Function " & sfuncNameAndPrefix & "Largest( ByVal " & sTempVars(0) & " As Integer "
        Else
            ' Without bLang the bar expressions themselves become parameter names, so each must be
            ' a valid identifier.
            sCode = sCode & "Private Function " & sfuncNameAndPrefix & "Largest( ByVal " & asBars(0) & " As Integer "
        End If

        sFuncHead = Nothing
        sFuncHead = sfuncNameAndPrefix & "Largest( " & asBars(0)

        For nCount = 1 To asBars.Length - 1

            If bLang Then
                sTempVars(nCount) = CParserUtils.TempVarName(nCounter, Not bLang, False)
                sCode = sCode & ",  ByVal " & sTempVars(nCount) & " As Integer "
            Else
                sCode = sCode & ",  ByVal " & asBars(nCount) & " As Integer "
            End If

            sFuncHead = sFuncHead & ", " & asBars(nCount)
        Next

        sFuncHead = sFuncHead & ")"
        sCode = sCode & ") As Integer" & vbCrLf

        If bLang Then asBars = sTempVars
        sCode = sCode & CodeHelper("Dim nLarge    As Integer") & vbCrLf

        sCode = sCode & CodeHelper("nLarge = " & asBars(0))

        For nCount = 0 To asBars.Length - 2
            sCode = sCode & CodeHelper("If nLarge < " & asBars(nCount + 1) & " Then")
            sCode = sCode & vbTab & CodeHelper(" nLarge = " & asBars(nCount + 1))
            sCode = sCode & CodeHelper("End If")
        Next

        sCode = sCode & CodeHelper("Return nLarge")
        sCode = sCode & "End Function" & vbCrLf

    End Sub

    ' *************************************************************
    ' FUNCTION    :	PickArrayVar(sexp As string,bwithbracket As boolean, nLineNum as integer) As String
    ' BODY  :            picks up the array variable with or without the bar number.
    '					  returns the part of sExp before the parentheses; if bwithbracket is false,
    '					  the bar number in [] is removed too.
    ' *************************************************************
    Friend Function PickArrayVar(ByVal sexp As String, ByVal bwithbracket As Boolean, ByVal nLineNum As Integer) As String

        Dim nOpen As Integer, nClose As Integer

        sexp = RemoveOuterParentheses(sexp, True)
        nOpen = sexp.IndexOf("(")

        ' A "(" at index 0, or none at all, gives Nothing.
        If nOpen <= 0 Then Return Nothing
        Do While True

            ' nPos is ByRef. -2 afterwards means no "(" from there on; together with nClose -1, a
            ' position means that "(" is never closed.
            Dim nPos As Integer = nOpen
            nClose = FindClosingPosition(sexp, nPos)

            If nClose = -1 AndAlso nPos = -2 Then
                Return Nothing
            ElseIf nClose = -1 AndAlso nPos >= 0 Then
                AddToErrors(sexp, "missing closing )", nLineNum)
                Return Nothing
            Else
                If nClose <> nOpen AndAlso nClose > 0 Then

                    sexp = sexp.Substring(0, nOpen)

                    If bwithbracket Then Return sexp

                    sexp = RemoveParentheses(sexp, True)
                    Return sexp

                End If

                'continue getting rid of parenthesis
                nOpen = sexp.IndexOf("(", nClose)
                If nOpen = -1 Then Exit Do
            End If

        Loop

        Return sexp

    End Function

    ' *************************************************************
    ' FUNCTION:	   GetNameOnly(myStr As String) As String
    ' BODY:        Returns name, removes [] and () 
    ' ex: "isup(barnum, fastAVG)" -> "isup"
    ' ************************************************************
    Friend Function GetNameOnly(ByVal sStr As String) As String

        Dim nIndex As Integer, n1 As Integer

        ' "isup(barnum, fastAVG)" gives "isup", while numbers and literals come back unchanged.
        ' Brackets before the first letter stay, and StripOffChars trims whatever is left at the
        ' ends.
        sStr = RemoveOuterParentheses(sStr, True)

        If IsNumericOrLiteral(sStr, False) Then Return sStr

        n1 = CParserUtils.FindTheFirstLetter(sStr)

        nIndex = sStr.IndexOf("[")

        If nIndex <> -1 AndAlso nIndex > n1 Then sStr = Left(sStr, nIndex)

        'get rid of remaining parentheses after removing outer pair parentheses.
        nIndex = sStr.IndexOf("(")

        If nIndex <> -1 AndAlso nIndex > n1 Then sStr = Left(sStr, nIndex)
        nIndex = sStr.IndexOf(")")

        If nIndex <> -1 AndAlso nIndex > n1 Then sStr = Left(sStr, nIndex)
        nIndex = sStr.IndexOf("]")

        If nIndex <> -1 AndAlso nIndex > n1 Then sStr = Left(sStr, nIndex)

        If Not IsNumericOrLiteral(sStr, False) Then sStr = StripOffChars(sStr, False)

        Return sStr

    End Function

    ' **************************************************************
    ' FUNCTION    :	IsBoolExp(ByVal sExp As String) As Boolean
    ' BODY: determines if a comparison, logical or bitwise operator is in string
    ' ************************************************************
    Friend Shared Function IsBoolExp(ByVal sExp As String) As Boolean

        Dim oIndicators() As Char = New Char() {">"c, "<"c}

        'checks for logical and bitwise operators
        Dim oConditionals() As String = New String() {"And", "Or", "Not", "Xor", "AndAlso", "OrElse"}
        ' Any "<" or ">" counts, but "=" alone does not. Logical words count only when a space
        ' follows them.
        If sExp.IndexOfAny(oIndicators) <> -1 Then
            Return True
        ElseIf IndexOfAnyInString(sExp, oConditionals, True) <> -1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ' *************************************************************
    '  FUNCTION IsNumericOrLiteral(sExp as string, bLiteralOnly as boolean) as boolean
    '  PURPOSE  :	Method overload for the function below
    ' ************************************************************
    Friend Shared Function IsNumericOrLiteral(ByVal sExp As String, ByVal bLiteralOnly As Boolean) As Boolean
        Return IsNumericOrLiteral(sExp, bLiteralOnly, False)
    End Function

    ' *************************************************************
    '  FUNCTION :	IsNumericOrLiteral(sExp as string, bLiteralOnly as boolean, ByRef bDoubleNum as Boolean) as boolean
    '  PURPOSE  :	Can use this version of the function instead if 
    '               you need to know if the number is a double number, it
    '               checks also if the number has a period in the number.
    ' ************************************************************
    Friend Shared Function IsNumericOrLiteral(ByVal sExp As String, ByVal bLiteralOnly As Boolean, ByRef bDoubleNum As Boolean) As Boolean

        If sExp Is Nothing OrElse sExp.Length = 0 Then Return False

        sExp = sExp.Trim

        ' Any arithmetic sign means an expression, so "-1" is not accepted here.
        If sExp.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c}) <> -1 Then Return False

        'if the numbers are accepted
        If Not bLiteralOnly AndAlso IsNumber(sExp, bDoubleNum) Then Return True

        ' These four words also count as literals, compared ignoring case.
        If StrComp(sExp, "True", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "False", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "Nothing", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "SymbolData.NumRec", CompareMethod.Text) = 0 Then
            Return True
        End If

        'pad the string with blank spaces
        sExp = ReformatString(sExp)

        ' After padding, a literal must open at index 1 and close at Length - 2, or at Length - 3
        ' followed by "c". '"abc"' and '"a"c' are accepted; 'x & "a"' is not.
        Dim nHead As Integer = sExp.IndexOf(""""c)

        If nHead = -1 Then
            Return False
        Else

            Dim nTail As Integer = sExp.LastIndexOf(""""c)

            'if string is properly enclosed by ""
            If nHead = 1 Then

                'if the string is "", Return true
                If nTail = sExp.Length - 2 Then
                    Return True
                    'if the string is properly quoted but includes a "c
                ElseIf nTail = sExp.Length - 3 AndAlso
                  Char.ToLower(sExp.Chars(sExp.Length - 2)) = "c"c Then
                    Return True
                End If

            End If

            Return False

        End If

    End Function

    ' *************************************************************
    '  FUNCTION :	IsNumber(ByVal sStr As String) As Boolean
    '  PURPOSE  :	Method overload for the function below
    ' ************************************************************
    Friend Shared Function IsNumber(ByVal sStr As String) As Boolean
        Dim bDoubleNumber As Boolean = False
        Return IsNumber(sStr, bDoubleNumber)
    End Function

    ' *************************************************************
    '  FUNCTION   :	IsNumber(ByVal sStr As String, ByRef bDoubleNumber As Boolean) As Boolean
    '  PURPOSE    :	checks if the string is a number; also checks if the number has a period
    '               in it (which indicates it is a double) and returns this in bDoubleNumber.
    ' ************************************************************
    Friend Shared Function IsNumber(ByVal sStr As String, ByRef bDoubleNumber As Boolean) As Boolean

        ' Also accepts a number ending in a VB type character & ! # % @. bDoubleNumber is set only
        ' for a plain number holding a "." with no type character.
        Dim sNum As String
        Dim nStartPos As Integer
        Dim cSpecialwhileLoop() As Char = New Char() {"&"c, "!"c, "#"c, "%"c, "@"c}

        bDoubleNumber = False

        If sStr Is Nothing OrElse sStr.Length = 0 Then Return False

        sStr = sStr.Replace(" ", "")
        'the index of the first letter.
        nStartPos = CParserUtils.FindTheFirstLetter(sStr)

        If nStartPos <= 0 Then
            sNum = sStr.Trim
        Else
            sNum = sStr.Substring(0, nStartPos)
        End If

        'checks : is digit?
        If IsNumeric(sNum) Then

            If nStartPos < 0 Then
                ' "1.5" sets bDoubleNumber; "1.5#" does not.
                If sNum.IndexOf(".") > -1 AndAlso sNum.IndexOfAny(cSpecialwhileLoop) = -1 Then bDoubleNumber = True
                Return True
            End If

            If nStartPos = sStr.Length - 1 Then Return True
            If sNum = sStr Then Return True
            If Char.IsLetterOrDigit(sStr.Chars(nStartPos + 1)) Then Return False

            Return True
        End If

        'check if the number ends with a type character
        If nStartPos < 0 AndAlso IsLastCharOneOfTheSpecials(sNum, cSpecialwhileLoop) Then
            ' A trailing type character is dropped and the rest is checked again, so "10&" is
            ' accepted.
            If Not IsNumber(Left(sNum, sNum.Length - 1)) Then Return False
            Return True
        End If

        Dim name As String = Right(sNum, sNum.Length - 1).Trim
        name = sNum.Substring(sNum.IndexOf(".") + 1)

        If StrComp(name, "maxvalue", CompareMethod.Text) = 0 OrElse
          StrComp(name, "minvalue", CompareMethod.Text) = 0 Then
            If sNum.Chars(0) = "-"c OrElse sNum.Chars(0) = "+"c OrElse
              sNum.Chars(0) = name.Chars(0) Then
                Return True
            End If
        End If


        Return False

    End Function

    ' *************************************************************
    ' FUNCTION    :	IsLastCharacterOneOfTheSpecials(ByVal sExp As String, ByVal acSpecial() As Char) As Boolean
    ' BODY: returns true if the last char in the string is one of the characters passed in acSpecial
    ' otherwise returns false
    ' ************************************************************
    Private Shared Function IsLastCharOneOfTheSpecials(ByVal sExp As String, ByVal acSpecial() As Char) As Boolean

        Dim nCount As Integer, cTail As Char
        cTail = sExp.Chars(sExp.Length - 1)

        For nCount = 0 To acSpecial.Length - 1
            If cTail = acSpecial(nCount) Then Return True
        Next

        Return False

    End Function

    ' *************************************************************
    ' FUNCTION:    FindTheFirstLetter(ByVal sStr As String) As Integer
    ' 	FUNCTION 		findTheFirstLetter: returns the index of the first letter or $
    '                                      in the string sStr.
    '	RETURNS:		if sStr contains no letter, return -1.
    ' ************************************************************
    Private Shared Function FindTheFirstLetter(ByVal sStr As String) As Integer
        Return FindTheFirstLetter(sStr, False, False)
    End Function

    ' *************************************************************
    'FUNCTION:     FindTheFirstLetter() As Integer)
    ' BODY:	returns the index of the first "-" or "+" if bMinusPlus is true,
    '       of the first digit if bDigits is true, otherwise of the first letter or $.
    '	RETURNS:		-1 if nothing is found
    ' ************************************************************
    Private Shared Function FindTheFirstLetter(ByVal sStr As String, ByVal bMinusPlus As Boolean,
      ByVal bDigits As Boolean) As Integer

        ' Char.IsLetter accepts any Unicode letter, not only a-z.
        Dim nCount As Integer
        For nCount = 0 To sStr.Length - 1

            If bMinusPlus Then
                If sStr.Chars(nCount) = "+"c Or sStr.Chars(nCount) = "-"c Then Return nCount

            ElseIf bDigits Then
                If Char.IsDigit(sStr.Chars(nCount)) Then Return nCount

            Else
                If Char.IsLetter(sStr.Chars(nCount)) OrElse sStr.Chars(nCount) = "$"c Then Return nCount
            End If

        Next

        Return -1

    End Function

    ' *************************************************************
    ' FUNCTION    :	 GetLoopHeader(ByVal sLoopvar As String, ByVal sStart As String, ByVal sEnd As String) As String
    ' BODY  : returns the loop header
    ' ************************************************************
    Friend Function GetLoopHeader(ByVal sLoopvar As String, ByVal sStart As String,
      ByVal sEnd As String) As String
        ' The end bound is exclusive: ("i", "0", "n") gives "For i =  0 To n-1".
        Return "For " & sLoopvar & " =  " & sStart & " To " & sEnd & "-1"
    End Function

    ' *************************************************************
    ' FUNCTION:	GetEndLineForInequation(ByVal sKey As String, ByVal sline As String, ByVal nInit As Integer, ByVal sLoopVar As String, ByVal nLineNum As Integer) As Integer
    ' BODY:  returns the original line number of the end of the current block
    '   where the keyword "sEndKey" is found. It switches to figure
    '   out which "end" keyword to search for.
    ' INPUT PARAMETER : Keyword begin line
    ' ************************************************************
    Friend Function GetEndLineForInequation(ByVal sKey As String, ByVal sline As String, ByVal nInit As Integer, ByVal sLoopVar As String, ByVal nLineNum As Integer) As Integer

        ' Returns the original line number of the keyword that closes the block opened on line
        ' nInit; 0 means not found. sKey picks the closing word, so "for" looks for "Next".
        Dim sEndKey As String, sTmp As String
        Dim sExp As String

        Dim oStack As New Stack
        Dim nOriLine As Integer

        sExp = FindFnCallByInternalVariable(sline)

        'find the end keyword of the block
        Select Case sKey.ToLower

            Case "if"
                sEndKey = "End If"
            Case "select"
                sEndKey = "End Select"
            Case "while"
                sEndKey = "End While"
            Case "for"
                sEndKey = "Next"
            Case "do"
                sEndKey = "Loop"
            Case Else
                sEndKey = ""
                Return 0

        End Select

        ' moSortedOriFile keys run from 1 without gaps, so index nInit - 1 is line nInit.
        For nOriLine = nInit - 1 To moSortedOriFile.Count - 1

            'returns the original line of line number from the sorted list
            sTmp = CStr(moSortedOriFile.GetByIndex(nOriLine)).Trim

            If Not sLoopVar Is Nothing Then
                sTmp = ConvertExp(sTmp, sLoopVar)
            End If

            'If the String doesn't begin with a comment
            If Not sTmp.Trim.StartsWith("'") Then

                'new sign will match ori sign without spaces, but may not start with the keyword
                If StrComp(sTmp.Trim, sline.Trim, CompareMethod.Text) = 0 OrElse
                  sTmp.Trim.ToLower.StartsWith(sKey.ToLower) AndAlso
                  InStr(sTmp.Replace(" ", "").Trim, sExp.Replace(" ", "").Trim, CompareMethod.Text) > 0 Then
                    ' The block's own opening line pushes the first level. It matches either as
                    ' the same text or as a line that starts with sKey and contains the rewritten
                    ' expression.
                    oStack.Push(CInt(moSortedOriFile.GetKey(nOriLine)))
                    'Check for closing keyword
                ElseIf InStr(sTmp.Trim, sEndKey, CompareMethod.Text) > 0 Then

                    'if the "end" keyword is found, remove the top element from the stack,
                    If oStack.Count > 0 Then

                        ' An end keyword found anywhere in the line closes one level; the level
                        ' that empties the stack gives the answer.
                        oStack.Pop()
                        'If there are no elements in the stack, return the nOriline
                        If oStack.Count = 0 Then
                            Return CInt(moSortedOriFile.GetKey(nOriLine))
                        End If

                    Else
                        Return Nothing
                    End If

                    'match the keywords (If, Select, For, do, etc)
                ElseIf InStr(sTmp.Trim, sKey.Trim, CompareMethod.Text) > 0 AndAlso IsBeginKeyword(sTmp, sKey, nLineNum) Then
                    ' A nested block with the same keyword opens another level, so its end is not
                    ' taken for the outer one.
                    oStack.Push(moSortedOriFile.GetKey(nOriLine))
                End If

            End If

        Next

        ' Running out of lines with blocks still open returns the line of the innermost open
        ' block.
        If oStack.Count > 0 Then
            Return CInt(oStack.Pop())
        Else
            Return Nothing
        End If

    End Function

    ' ***************************************************************
    ' PURPOSE :	converts an expression line to a loop line
    ' ***************************************************************
    Private Function ConvertExp(ByVal sExp As String, ByVal sLoopVar As String) As String

        Dim sOptLoopVar As String

        ' The table's entry for "bar" names the bar variable. It is replaced by sLoopVar even
        ' before "[", since bPatternWithBracket is False.
        sOptLoopVar = CStr(KeyWordPairTable("bar"))
        sExp = ReplaceStringWith(sExp, sOptLoopVar, sLoopVar, False)
        Return sExp

    End Function

    ' *************************************************************
    ' FUNCTION:	IsBeginKeyword(ByVal sLine As String, ByVal sKey As String, ByVal nLineNum As Integer) As Boolean
    '  PURPOSE    : checks if the sKey is used at the beginning of the string. The method looks
    '                for a open parantheses after the keyword. If it is not found,
    '                the method looks for a blank space after keyword
    ' ************************************************************
    Friend Function IsBeginKeyword(ByVal sLine As String, ByVal sKey As String, ByVal nLineNum As Integer) As Boolean

        Dim nStartPos As Integer

        If sLine Is Nothing Then Return False

        ' The trailing space lets a bare keyword such as "Else" match sKey followed by a space.
        sLine = sLine.Trim & " "

        ' InStr is 1-based, so 1 means the keyword starts the trimmed line: "If(a) Then" gives
        ' True and "EndIf x" does not.
        nStartPos = InStr(sLine, sKey & "(", CompareMethod.Text)

        If nStartPos > 0 AndAlso nStartPos <= 2 Then

            If StrComp(sKey, "For", CompareMethod.Text) = 0 Then
                ' For and Dim never take "(" right after the keyword, so that form is logged as a
                ' syntax error.
                AddToErrors(sLine, "Invalid Syntax. No () used in For loop", nLineNum)
                Return False
            ElseIf StrComp(sKey, "Dim", CompareMethod.Text) = 0 Then
                AddToErrors(sLine, "Invalid Syntax. No () used in Declaration", nLineNum)
                Return False
            ElseIf nStartPos = 2 And CStr(sLine.Chars(0)) = " " Then
                Return True
            ElseIf nStartPos = 1 Then
                Return True
            Else
                Return False
            End If

        Else

            'for "if" "while" "do" ... 
            nStartPos = InStr(sLine, sKey & " ", CompareMethod.Text)

            If nStartPos > 0 Then
                If nStartPos = 1 Then
                    Return True
                ElseIf nStartPos = 2 And CStr(sLine.Chars(0)) = " " Then
                    Return True
                End If
            End If

            Return False

        End If

    End Function


    '**************************************************************************
    ' FUNCTION IsIIFEquation(ByVal sLine As String, Byref sCode as string, ByVal nLineNum As Integer) As Boolean
    '
    ' BODY: checks if the line assigns an IIF expression to a variable; if so, sCode returns
    '       an If statement with the condition of the IIF.
    ' ************************************************************************
    Friend Function IsIIFEquation(ByVal sLine As String, ByRef sCode As String, ByVal nLineNum As Integer) As Boolean

        Dim nEquationPos As Integer = sLine.IndexOf("=")
        Dim nIIFPos As Integer = InStr(sLine, "IIF", CompareMethod.Text)

        If nIIFPos > 0 AndAlso nEquationPos <> -1 AndAlso nEquationPos < nIIFPos Then

            ' Expects the text after "=" to start with IIF. "x = IIF(a > 1, 2, 3)" becomes "(a >
            ' 1, 2, 3)", then "a > 1, 2, 3", and sCode is "If a > 1 Then ".
            Dim sTempLine As String = sLine.Substring(nEquationPos + 1).Trim
            sTempLine = Right(sTempLine, sTempLine.Length - 3).Trim
            sTempLine = StripOffChars(sTempLine, True).Trim

            'split the condition into three pieces: condition, if true, if false.
            Dim asParen1() As String = Me.ParseExpWithSep(sTempLine, ",", nLineNum)

            sCode = "If " & asParen1(0) & " Then "
            Return True

        Else
            Return False
        End If

    End Function


    ' *************************************************************
    ' FUNCTION Public Shared Function IsInArrayList(ByVal oArrList As ArrayList, ByVal sVar As String) As Boolean
    ' PURPOSE: checks if sVar is in the arraylist oArrList
    ' ************************************************************
    Friend Function IsInArrayList(ByVal oArrayList As ArrayList, ByVal sVar As String) As Boolean

        Dim oTemp As New ArrayList(oArrayList)

        If oArrayList.Contains(sVar) Then
            Return True

        Else

            ' The caller's list is sorted in place, ignoring case, as a side effect of this
            ' lookup.
            oArrayList.Sort(New CaseInsensitiveComparer())
            If oArrayList.BinarySearch(sVar, New CaseInsensitiveComparer()) >= 0 Then
                Return True
            Else
                Return False
            End If

        End If

    End Function

    ' *************************************************************
    ' FUNCTION   	:	FindOriLineNum(ByVal sExp As String, ByVal sKey As String) As String
    ' BODY        :  returns the original line numbers of the line which matches sExp
    ' ************************************************************
    Friend Function FindOriLineNum(ByVal sExp As String, ByVal sKey As String) As String

        Dim sLine As String

        sExp = sExp.Trim

        'If the input parameter sExp matches a key, we use the value associated with that key
        If moCombinedOptLists.ContainsKey(sExp) Then
            sExp = CStr(moCombinedOptLists(sExp))
        End If

        For Each sLine In moOriFile.Keys

            'skip comment lines, the line has to start with sKey
            If sLine.IndexOf("'"c) = -1 AndAlso StartWith(sLine, sKey) Then

                ' Lines holding any "'" are skipped. sKey is a regex pattern that must match at
                ' the start of the line.
                If StrComp(ReverseBack(sLine), sExp, CompareMethod.Text) = 0 Then
                    Return CStr(moOriFile(sLine))

                    'compare with the line in which the bar variable is replaced by the loop variable
                ElseIf StrComp(sExp, Me.ReplaceBar(sLine, msBarLoopVar), CompareMethod.Text) = 0 Then
                    ' Given a single line, ReplaceBar returns that line with the bar variable
                    ' renamed to msBarLoopVar.
                    Return CStr(moOriFile(sLine))
                End If
            End If
        Next

        Return Nothing

    End Function

    ' *************************************************************
    ' FUNCTION: ReplaceBar(ByVal sFile As String, ByVal sLoopvar As String) As String
    ' BODY: iterates thru the original lines replacing the bar variable with the sLoopvar
    ' SPECIAL CASES: not in comments, not inside strings of break and debugmsg lines
    ' INPUT PARAMETERS:
    '     the string to be replaced, the new name for the looping variable
    ' ************************************************************
    Friend Function ReplaceBar(ByVal sFile As String, ByVal sLoopvar As String) As String

        Dim m As Match
        Dim oRegex As Regex
        Dim sPatt As String, sNewLine As String
        Dim sNewKey As String, sOldKey As String = Nothing
        Dim sBar As String
        ' msBar must be set through SetBarVarName first. The pattern needs a non-word character on
        ' each side, so each line is padded with spaces to let a name at either end match.
        sBar = CParserUtils.VarPatterns(msBar)

        sPatt = "[\W]" & sBar & "[\W]"
        oRegex = New Regex(sPatt)

        For Each sNewKey In moOriFile.Keys
            'no need to replace the bar variable in comment lines.
            Dim bReplaced As Boolean = False
            If sNewKey.IndexOf("'"c) = -1 Then

                sOldKey = sNewKey.Trim : sNewKey = " " & sNewKey & " "

                'no need to replace bar variable in the strings of break and debugmsg lines.
                If sNewKey.IndexOf("""") >= 0 AndAlso
                  (sOldKey.ToLower.StartsWith("break") OrElse sOldKey.ToLower.StartsWith("debugmsg")) Then

                    ' In break and debugmsg lines that hold a literal, the bar name inside the
                    ' message text is kept.
                    sNewKey = CParserUtils.ReplaceNonString(sOldKey, msBar, sLoopvar, True)
                    bReplaced = True

                Else

                    'look for the pattern for bar, for example: HL[Bar - 1]
                    m = oRegex.Match(sNewKey)

                    While m.Success

                        ' sLoopvar is a replacement pattern here, so a "$" in it is read as a
                        ' substitution.
                        sNewLine = Regex.Replace(m.Value, sBar, sLoopvar)
                        sNewKey = sNewKey.Replace(m.Value, sNewLine)
                        m = m.NextMatch
                        bReplaced = True

                    End While

                End If

            End If

            ' Every copy of the original line text in sFile is replaced, wherever it appears.
            If bReplaced Then sFile = sFile.Replace(sOldKey, sNewKey.Trim)

        Next

        Return sFile

    End Function

    ' *************************************************************
    ' FUNCTION:	    ReverseBack(ByVal sexp As String) As String
    '     PURPOSE:  replaces "high", "low", "volume", "close", "open" with
    '               "H", "L", "V", "C", "O".
    ' *************************************************************
    Friend Function ReverseBack(ByVal sexp As String) As String

        Dim numOfLines As Integer = 0

        ' Two rounds, because each match swallows its boundary characters: "High-High" becomes
        ' "H-High" in the first round and "H-H" in the second.
        Do
            sexp = Me.ReverseExp("H", sexp)
            sexp = Me.ReverseExp("L", sexp)
            sexp = Me.ReverseExp("V", sexp)
            sexp = Me.ReverseExp("C", sexp)
            sexp = Me.ReverseExp("O", sexp)

            numOfLines = numOfLines + 1
        Loop While numOfLines <= 1

        Return sexp

    End Function

    ' *************************************************************
    ' FUNCTION: ReverseExp(ByVal sKey As String, ByVal sexp As String) As String
    ' ************************************************************
    Private Function ReverseExp(ByVal sKey As String, ByVal sexp As String) As String

        sexp = " " & sexp & " "

        Dim m As Match
        Dim regex2 As Regex, oRegex As Regex
        Dim sReplacement As String
        Dim sNewLine As String

        Select Case sKey
            Case "H"
                sReplacement = CStr(moKeyWordTable("H"))
            Case "L"
                sReplacement = CStr(moKeyWordTable("L"))
            Case "C"
                sReplacement = CStr(moKeyWordTable("C"))
            Case "O"
                sReplacement = CStr(moKeyWordTable("O"))
            Case "V"
                sReplacement = CStr(moKeyWordTable("V"))
            Case Else
                sReplacement = ""
                ' An unknown key returns sexp with the added spaces still on.
                Return sexp
        End Select

        ' The keyword table value is used as a regex pattern for the word itself.
        regex2 = New Regex(sReplacement, RegexOptions.IgnoreCase)

        'pad the word with non word characters
        sReplacement = "[^_a-z0-9]" & sReplacement & "[^_a-z0-9]"
        oRegex = New Regex(sReplacement, RegexOptions.IgnoreCase)

        m = oRegex.Match(sexp)


        While m.Success

            sNewLine = m.Value
            sNewLine = regex2.Replace(sNewLine, sKey)
            sexp = sexp.Replace(m.Value, sNewLine)
            m = m.NextMatch

        End While


        'removes the ' ' added earlier to parse sexp
        sexp = sexp.Substring(1, sexp.Length - 2)
        Return sexp

    End Function

    ' *************************************************************
    '  SUBROUTINE :	AddToCombinedOptList(byval skey as string, byval svalue as string)
    '   PURPOSE   :	 method added to remove class variable access
    ' ************************************************************
    Friend Sub AddToCombinedOptList(ByVal sKey As String, ByVal sValue As String)

        If Not moCombinedOptLists.Contains(sKey.Trim) Then
            moCombinedOptLists.Add(sKey.Trim, sValue.Trim)
        End If

    End Sub

    ' *************************************************************
    ' FUNCTION:    StartWith(sLine as String, sStartWith as string) As Boolean
    ' BODY:  checks if the pattern string (sStartWith) is at the beginning of the
    ' source string sLine,
    ' ************************************************************
    Friend Function StartWith(ByVal sLine As String, ByVal sStartWith As String) As Boolean

        Dim oRegex As Regex
        Dim sPattern As String
        Dim m As Match
        ' sStartWith is a regex. True only when the text of its first match also begins sLine:
        ' ("if x", "if") gives True, ("x if", "if") gives False.
        oRegex = New Regex(sStartWith, RegexOptions.IgnoreCase)
        m = oRegex.Match(sLine)

        If m.Success Then
            sPattern = m.Value
            If sLine.StartsWith(sPattern) Then Return True
        End If

        Return False

    End Function

    ' *************************************************************
    ' FUNCTION: Add( sName as String, sType as String)
    '  adds the argument to atArgs array if it is not in the array yet
    ' ************************************************************
    Friend Sub Add(ByRef atArgs() As ArgumentsSet, ByVal sName As String, ByVal sType As String, ByVal sOriVar As String,
      ByVal bIsBar As Boolean, ByVal bArray As Boolean)

        Dim nSize As Integer

        If atArgs Is Nothing Then
            nSize = 0
        Else
            nSize = atArgs.Length
        End If

        ' An entry that Contains already finds is not added; a new entry goes at the end.
        If Not Contains(atArgs, sName, sType, 0, sOriVar, bIsBar, bArray) Then
            ReDim Preserve atArgs(nSize)
            atArgs(nSize) = New ArgumentsSet(sName, sType, bIsBar, bArray)
            atArgs(nSize).sOriArgument = sOriVar
        End If

    End Sub

    ' *************************************************************
    ' FUNCTION:	Contains(ByVal sArg As String) As Boolean
    ' checks if the argument is in the list.
    ' *************************************************************
    Friend Function Contains(ByRef atArgs() As ArgumentsSet, ByVal sName As String, ByVal sType As String,
      ByRef nIndex As Integer, ByVal sOriArg As String, ByVal bIsBar As Boolean, ByVal bArray As Boolean) As Boolean

        Dim nCount As Integer

        If atArgs Is Nothing Then Return False

        ' A match needs the same name ignoring case, the stored original text inside sOriArg, and
        ' the same array flag. sType and bIsBar are not compared.
        For nCount = 0 To atArgs.Length - 1

            If StrComp(atArgs(nCount).sArgumentName, sName, CompareMethod.Text) = 0 AndAlso
              InStr(sOriArg, atArgs(nCount).sOriArgument, CompareMethod.Text) > 0 AndAlso
              atArgs(nCount).bIsArray = bArray Then

                nIndex = nCount
                Return True

            End If

        Next

        Return False

    End Function

    ' *************************************************************
    ' FUNCTION       :	ContainsArgName( byval sName As String, ByVal sOriName As String, ByVal atArgs() As ArgumentsSet) As Integer
    ' BODY  :  Returns the index of the parameter name in the array of function arguments. Returns -1 if not found.
    ' *************************************************************
    Friend Function ContainsArgName(ByVal sName As String, ByVal sOriName As String, ByVal atArgs() As ArgumentsSet, ByVal bOriName As Boolean) As Integer

        Dim nCount As Integer

        If sName Is Nothing Then Return -1

        ' atArgs must not be Nothing here. With bOriName only the original names are compared;
        ' otherwise both names must match, ignoring case.
        For nCount = 0 To atArgs.Length - 1

            If bOriName Then
                If String.Compare(atArgs(nCount).sOriArgument, sName, True) = 0 Then
                    Return nCount
                End If
            Else
                If String.Compare(atArgs(nCount).sArgumentName, sName, True) = 0 AndAlso
                  String.Compare(atArgs(nCount).sOriArgument, sOriName, True) = 0 Then

                    Return nCount

                End If
            End If

        Next

        Return -1

    End Function


    ' *************************************************************
    ' FUNCTION: GetInternalFnNameOnly(ByVal sLine As String) As String
    ' BODY: return the generated function name inside the line.
    '       For example: _NAFunction2Exp52 = _NAFunction2ExpGreatest(_NAExpVar34, _NAExpVar35); return
    '       _NAFunction2Exp52
    ' ************************************************************
    Friend Function GetInternalFnNameOnly(ByVal sLine As String) As String

        Dim nTemp As Integer
        Dim sTmp As String = Nothing

        nTemp = InStr(sLine, FUNCNAME, CompareMethod.Text)

        If nTemp > 0 Then
            ' Returns the text from the first _NAFunction up to the next "(", trimmed, so anything
            ' between them comes along. Nothing is returned when no "(" follows.
            sTmp = sLine.Substring(nTemp - 1)
            nTemp = sTmp.IndexOf("(")

            If nTemp > 0 Then Return sTmp.Substring(0, nTemp).Trim
        End If

        Return Nothing

    End Function

    ' *************************************************************
    '  FUNCTION   :	GetFunctionParameters(ByVal sFuncPrototype As String, ByRef sFuncName As String,
    '    	 ByVal bGenedNameInside As Boolean, ByVal nLineNum As Integer) As String()
    '
    'PARAMETERS:	sFuncPrototype:  the string starts with the function name
    '										  and ends with ")".
    ' 			sFuncName: returns the function name if bGenedNameInside is true
    '			If there are no parameters, return nothing, otherwise remove the ( ) and return the parameters.
    ' ************************************************************
    Friend Function GetFunctionParameters(ByVal sFuncPrototype As String, ByRef sFuncName As String,
      ByVal bGenedNameInside As Boolean, ByVal nLineNum As Integer) As String()

        sFuncPrototype = RemoveParentheses(sFuncPrototype, True) : sFuncPrototype = sFuncPrototype.Trim

        ' Without bGenedNameInside, sFuncName must already hold the name that starts
        ' sFuncPrototype.
        If bGenedNameInside Then sFuncName = GetNameOnly(sFuncPrototype)

        Dim sParams As String = sFuncPrototype.Substring(sFuncName.Length)

        If IsEmptyParenthese(sParams) = True Then
            'no ( ), parameters not included
            Return Nothing
        Else

            ' "Avg(C, 10)" yields "C" and " 10"; "Avg()" returns Nothing.
            sParams = RemoveOuterParentheses(sParams, True)
            Return ParseExpWithSep(sParams, ",", nLineNum)

        End If

    End Function

    ' *************************************************************
    ' FUNCTION: IsExpInOriFile(ByVal sExp As String, ByRef sOriLine as string) As Boolean
    '  PURPOSE: checks if the string sExp is part of an original line contained in the hash table moOriFile
    '           after converting both back with ReverseBack.
    ' ************************************************************
    Friend Function IsExpInOriFile(ByVal sExp As String, ByRef sOriLine As String) As Boolean

        sExp = ReverseBack(sExp).Trim
        Dim sKey As String

        For Each sKey In moOriFile.Keys

            'get rid of comment
            If sKey.IndexOf("'"c) = -1 Then

                'original match.
                If InStr(sKey, sExp, CompareMethod.Text) > 0 Then
                    sOriLine = sKey
                    Return True
                End If

                ' On a False result, sOriLine holds the last key examined and carries no meaning.
                sOriLine = sKey
                sKey = ReverseBack(sKey).Trim

                'reverse back match.
                If InStr(sKey, sExp, CompareMethod.Text) > 0 Then Return True
            End If

        Next

        Return False


    End Function

    ' *************************************************************
    ' FUNCTION:	 MoveNBarFront(ByVal asVars() As String) As String()
    ' BODY:  moves the elements which contain a bar number in [] in front of the array.
    ' ************************************************************
    Friend Function MoveNBarFront(ByVal asVars() As String) As String()

        Dim sTmp As String
        Dim asCopy(asVars.Length - 1) As String
        Dim nTemp As Integer, nBegin As Integer
        Array.Copy(asVars, asCopy, asVars.Length)
        nBegin = 0
        ' Entries holding "[" move to the front in their original order, while the others may
        ' change order: {"a", "b", "c[1]"} gives {"c[1]", "b", "a"}.
        For nTemp = 0 To asCopy.Length - 1

            'if the parameter has a bar number, move it in the front of the array.
            If asCopy(nTemp).IndexOf("[") <> -1 Then

                sTmp = asCopy(nTemp)
                'compare the index
                If nTemp > nBegin Then

                    asCopy(nTemp) = asCopy(nBegin)
                    asCopy(nBegin) = sTmp
                    nBegin = nBegin + 1

                    'if nBegin has a bar number
                ElseIf asCopy(nBegin).IndexOf("[") <> -1 Then
                    nBegin = nBegin + 1
                End If

            End If

        Next

        Return asCopy

    End Function

    ' *************************************************************
    ' FUNCTION: IsValidOperand(ByVal sOperand As String) As Boolean
    ' PURPOSE:	if the operand has nonalphanumerical characters,
    '				return false. Return true otherwise.
    ' ************************************************************
    Friend Function IsValidOperand(ByVal sOperand As String, ByVal bLogError As Boolean, ByVal nLineNum As Integer) As Boolean

        Dim oRegex As Regex

        'Allows variables, with underscore, numbers, letters and brackets without quotes
        If Not IsEmptyParenthese(sOperand) Then
            sOperand = RemoveOuterParentheses(sOperand, True)
        End If

        sOperand = sOperand.Replace(" ", "")

        'if it is a number
        If IsNumeric(sOperand) Then
            Return True
        Else

            'if it is a variable
            oRegex = New Regex("^[_a-z]\w*([[][\da-z]+]){0,1}$", RegexOptions.IgnoreCase)

            ' A name may carry one index made only of letters or digits: "C[1]" and "x_2" pass,
            ' "C[n+1]" and "C[1][2]" fail.
            If oRegex.IsMatch(sOperand) Then
                Return True

            Else

                If bLogError Then AddToErrors(sOperand, sOperand & " is not a valid operand", nLineNum)
                'if it is not a variable or a numeric, return false.
                Return False

            End If

        End If

    End Function

    ' *************************************************************
    ' FUNCTION:	IsPlusMinus(ByVal sExp As String, ByVal nPos As Integer) As Boolean
    ' BODY: checks if the operator at nPos is a sign like in "-2":
    '       return true if the first "+" or "-" is at nPos and there is no letter,
    '       $ or digit before it.
    ' ************************************************************
    Friend Function IsPlusMinus(ByVal sExp As String, ByVal nPos As Integer) As Boolean


        ' True only when the first "+" or "-" sits at nPos and comes before every letter, "$" and
        ' digit. In "-2" at 0 it is a sign; the "-" in "a-2" is not.
        Dim nCount As Integer = CParserUtils.FindTheFirstLetter(sExp, True, False)
        Dim nTemp As Integer = CParserUtils.FindTheFirstLetter(sExp)
        Dim nDigit As Integer = CParserUtils.FindTheFirstLetter(sExp, False, True)

        If nTemp >= 0 AndAlso sExp.Chars(nTemp) <> "$"c AndAlso Not Char.IsLetter(sExp.Chars(nTemp)) Then
            nTemp = sExp.Length - 1
        End If
        If nDigit >= 0 AndAlso Not Char.IsDigit(sExp.Chars(nDigit)) Then
            nDigit = sExp.Length - 1
        End If

        If nCount >= 0 Then


            If nTemp >= 0 AndAlso nCount > nTemp Then Return False
            If nDigit >= 0 AndAlso nCount > nDigit Then Return False


            If nCount = nPos Then Return True


        End If

        Return False

    End Function

    ' *************************************************************
    '  SUBROUTINE:	addNestedIIFs(String sLine, ByRef nNum As Integer)
    '   PURPOSE  :	Adds 4 for each nested IIF to the loop count variable
    ' ************************************************************
    Friend Sub AddNestedIIFs(ByVal sLine As String, ByRef nNum As Integer)

        Dim nCount As Integer
        ' Counts IIF calls preceded by a space, comma or "="; each one after the first adds 4, so
        ' three give 8. An IIF right after "(" is not counted.
        Dim anPos() As Integer = InStrFn(sLine, "IIF", New String() {" ", ",", "="}, New String() {"("})

        If Not anPos Is Nothing Then

            For nCount = 1 To anPos.Length - 1
                nNum = nNum + 4
            Next

        End If

    End Sub

    ' *************************************************************
    ' FUNCTION   :	RemoveUnderScore(ByVal sFile As String) As String
    '  BODY : joins the lines which end with the line continuation character
    ' ************************************************************
    Friend Function RemoveUnderScore(ByVal sFile As String) As String

        Dim asLines() As String = Split(sFile, vbCrLf, , CompareMethod.Text)
        Dim nCount As Integer, sTmp As String, nNum As Integer

        For nCount = 0 To asLines.Length - 1

            If asLines(nCount).Length > 0 Then

                sTmp = asLines(nCount).Trim

                ' Continued lines are joined into the first one and the following lines blanked,
                ' so the line count, and with it every line number, stays the same. "a = 1 +_" and
                ' "2" become "a = 1 + 2" and "".
                If sTmp.EndsWith("_") Then

                    asLines(nCount) = Left(sTmp, sTmp.Length - 1).Trim
                    nNum = 1

                    ' A line ending in "_" must be followed by another line.
                    While asLines(nCount + nNum).Trim.EndsWith("_")
                        asLines(nCount) = asLines(nCount) & " " & Left(asLines(nCount + nNum).Trim, _
                                             asLines(nCount + nNum).Trim.Length - 1)
                        asLines(nCount + nNum) = ""
                        nNum = nNum + 1
                    End While

                    asLines(nCount) = asLines(nCount) & " " & asLines(nCount + nNum).Trim
                    asLines(nCount + nNum) = ""

                End If

            End If

        Next

        sFile = Join(asLines, vbCrLf)
        Return sFile

    End Function

    ' *************************************************************
    ' FUNCTION:	 WrapBarCondition(ByVal sBarCode As String, ByVal sCode As String) As String
    ' BODY:  wraps the code with the bar condition and an End If
    ' RETURNS: the wrapped code
    ' ************************************************************
    Friend Function WrapBarCondition(ByVal sBarCode As String, ByVal sCode As String) As String

        If sBarCode Is Nothing OrElse sBarCode.Length = 0 Then Return sCode
        ' sBarCode is expected to open an If block; the End If that closes it is appended here.
        sCode = sBarCode & Chr(13) & Chr(10) & sCode & Chr(13) & Chr(10) & vbTab & "End If " & Chr(13) & Chr(10)
        Return sCode

    End Function

    ' *************************************************************
    ' FUNCTION:	 IsAValidFnAndVarName(ByVal name As String) As Boolean
    ' BODY: checks the validity of the Variable (fn) name syntax
    ' ************************************************************
    Friend Function IsAValidFnAndVarName(ByVal sName As String) As Boolean

        Dim sPatt As String
        Dim oRegex As Regex

        ' \w also matches non-ASCII letters and digits after the first character.
        sPatt = "^[a-zA-Z_]\w*$"

        'a letter or underscore followed by letters, numbers, or underscores
        oRegex = New Regex(sPatt, RegexOptions.IgnoreCase)

        If oRegex.IsMatch(sName) Then
            Return True
        Else
            Return False
        End If

    End Function


    ' *************************************************************
    ' FUNCTION:	    SetDefaultParams(ByVal nNum As Integer, ByRef asParams() As String, ByVal sDefaultValue As String)
    ' BODY: fills the array with a default value
    ' ************************************************************
    Friend Sub SetDefaultParams(ByVal nNum As Integer, ByRef asParams() As String, ByVal sDefaultValue As String)

        Dim n As Integer

        ' nNum 0 gives an empty array; nNum 3 with "0" gives {"0", "0", "0"}.
        ReDim asParams(nNum - 1)

        For n = 0 To nNum - 1
            asParams(n) = sDefaultValue
        Next

    End Sub

    ' *************************************************************
    ' FUNCTION:	 IsNamedFormula(ByVal sFnName As String) As Boolean
    ' BODY:       checks if the function name is a named formula script in the
    '             directory of sPath
    ' INPUT PARAMETER : String sFn
    ' ************************************************************
    Friend Function IsNamedFormula(ByVal sFnName As String, ByVal sPath As String) As Boolean
        ' if string is empty return false
        If sPath Is Nothing OrElse sPath.Length = 0 Then Return False
        'An invalid variable name can not be a named formula
        If Not IsAValidFnAndVarName(sFnName) Then Return False

        ' The script type is looked up by name in the folder that contains sPath.
        Dim nResult As enumVBAScriptType = CIDE.DetermineScriptTypeFromFunctionName(sFnName, System.IO.Path.GetDirectoryName(sPath))

        Select Case nResult

            Case enumVBAScriptType.enuNamedFormulas
                Return True
            Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                Return True
            Case enumVBAScriptType.enuNamedFormulaTradeRanking
                Return True
            Case enumVBAScriptType.enuQuickIndicator
                Return True
            Case Else
                Return False
        End Select

    End Function

    ' *************************************************************
    ' FUNCTION: IsEquationInComparison(ByVal sLine As String) As Boolean
    ' ************************************************************
    Friend Function IsEquationInComparison(ByVal sLine As String) As Boolean

        ' Runs of spaces are collapsed first, so "else  if" is recognised.
        sLine = sLine.Trim : sLine = ReplaceString(sLine, "  ", " ")

        If sLine.ToLower.StartsWith("if ") OrElse sLine.ToLower.StartsWith("elseif ") OrElse
          sLine.ToLower.StartsWith("else if ") Then

            Return True

        ElseIf sLine.ToLower.StartsWith("while ") Then

            Return True

        ElseIf sLine.ToLower.StartsWith("until ") Then

            Return True

        End If

        Return False

    End Function

    ' *************************************************************
    ' FUNCTION:	 IsValidExpression(ByVal sExp As String, ByVal bLogError As Boolean) As Boolean
    ' BODY:  Determines if expression is valid: a comma is not allowed
    '        in an expression without parentheses
    ' ************************************************************
    Friend Function IsValidExpression(ByVal sExp As String, ByVal bLogError As Boolean, ByVal nLineNum As Integer, ByVal sOriLine As String) As Boolean

        'check for a comma with no ( before it
        If sExp.IndexOfAny(New Char() {"("c, ")"c}) = -1 AndAlso sExp.IndexOf(","c) > -1 Then
            ' Only the absence of any bracket is checked: "a, b" is rejected, while "f(a, b)" and
            ' "(a), b" pass.
            If bLogError Then AddToErrors(sOriLine, sOriLine & " is a invalid expression", nLineNum)
            Return False
        End If

        Return True

    End Function

    ' *************************************************************
    ' FUNCTION:	 CompareVariableToLoopCondition(ByVal sName As String) As Boolean
    ' BODY:  Checks the variable against the loop condition variables
    '        returns true if the name is contained in the list or is an operand
    '        of an expression in the list, otherwise returns false
    ' ************************************************************
    Friend Function CompareVariableToLoopCondition(ByVal sName As String) As Boolean

        ' Entries are stored upper-case, so the name is upper-cased before comparing.
        sName = sName.ToUpper

        'if no variables have been inserted into the list of items in the condition return false
        If moConditionVariableList.Count = 0 Then
            Return False
        ElseIf moConditionVariableList.Contains(sName) Then
            Return True
        End If

        'if there are operands in the Condition test for the case with bar - 3
        Dim nCount As Integer, anOperand() As Integer
        For nCount = 0 To moConditionVariableList.Count - 1

            If CStr(moConditionVariableList(nCount)).IndexOfAny(New Char() {"+"c, "-"c, "/"c, "*"c}) <> -1 Then

                anOperand = InStrFn(CStr(moConditionVariableList(nCount)), sName, _
                  New String() {"-", " ", "+", "*", "/", "(", ","}, New String() {"-", " ", "+", "*", "/", ")", ","})

                If Not anOperand Is Nothing AndAlso anOperand.Length > 1 Then Return True

            ElseIf CStr(moConditionVariableList(nCount)) = sName Then
                'if the array value is a variable
                Return True

            End If

        Next

        Return False

    End Function

    ' *************************************************************
    'BODY: reverse the combined operators: _NAVar1 = _NAVar1 * 2 becomes _NAVar1 *= 2.
    ' ************************************************************
    Private Function ReverseCombinedOpts(ByVal sExp As String) As String

        Dim sFront As String, sMid As String, nOpt As Integer, sOpt As Char
        Dim sTail As String

        ' Expects an "=" with a + - * or / somewhere after it; the first of those in the whole
        ' line is used. "_NAVar1 = _NAVar1 * 2" gives "_NAVar1 *= 2".
        nOpt = sExp.IndexOf("=")
        sFront = sExp.Substring(0, nOpt)

        Dim nCombindedOpt As Integer = sExp.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c})

        sMid = sExp.Substring(nOpt + 1, nCombindedOpt - nOpt - 1)

        'if it is combined opt, reverse it back to original
        If sFront.Trim = sMid.Trim Then

            sOpt = sExp.Chars(nCombindedOpt)
            sTail = sExp.Substring(nCombindedOpt + 1)

            sExp = sFront & CStr(sOpt) & "=" & sTail

        End If

        Return sExp

    End Function

    ' *************************************************************
    ' FUNCTION PrettyFormat(ByVal asKeyWords() As String, ByVal sOriginalCode As string
    ' BODY:    Replace the key words in the code with the spelling of the original keyword
    ' *************************************************************
    Public Shared Function PrettyFormat(ByVal asKeyWords() As String, ByVal sOriginalCode As String) As String

        Dim sNativeInfo As String = String.Empty

        Try

            Dim nCount As Integer
            Dim sCode As String
            If asKeyWords Is Nothing Then Return sOriginalCode
            sCode = sOriginalCode

            ' Each keyword is passed as both search and replacement, so any casing found is
            ' rewritten to the given spelling: "END IF" becomes "End If".
            For nCount = 0 To asKeyWords.Length() - 1
                sCode = ReformatKeywords(sCode, asKeyWords(nCount), asKeyWords(nCount))
            Next

            Return sCode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' ************************************************************
    ' Replaces the keyword sOld with sNew in the code, except inside quotes and comments
    ' ************************************************************
    Public Shared Function ReformatKeywords(ByVal sExp As String, ByVal sOld As String, ByVal sNew As String) As String

        Dim sNativeInfo As String = String.Empty

        Try

            ' sOld is used as a regex pattern and matched ignoring case.
            Dim oRegex As New Regex(sOld.Trim, RegexOptions.IgnoreCase)
            Dim m As Match = oRegex.Match(sExp)
            Dim sUnmatched As String
            Dim nComment As Integer
            Dim nStartPos As Integer = 0
            Dim nIndex As Integer
            ' All matches are taken to be as long as the first one. When sNew has that length too,
            ' as in PrettyFormat, match indexes from the unmodified text stay valid while sExp is
            ' edited.
            Dim nLength As Integer = m.Value.Length

            While m.Success

                nIndex = m.Index
                'get the string before the matched value
                'check if the substring is in quotes or in comment

                If StrComp(sExp.Substring(nIndex, nLength), sNew, CompareMethod.Binary) <> 0 Then
                    ' Text already spelled exactly as sNew is skipped. sUnmatched is the text
                    ' between the previous match and this one.
                    sUnmatched = sExp.Substring(nStartPos, nIndex - nStartPos)

                    If sUnmatched.Trim.Length > 0 Then

                        If (nIndex = 0 OrElse Not Char.IsLetterOrDigit(sExp.Chars(nIndex - 1))) AndAlso
                          (sExp.Length = nIndex + nLength OrElse Not Char.IsLetterOrDigit(sExp.Chars(nIndex + nLength))) Then


                            ' The match must not touch a letter or digit on either side; "_"
                            ' counts as a boundary. sSubstring is the part of the current line
                            ' before the match.
                            nComment = sUnmatched.LastIndexOf(vbCrLf)

                            'the part of the line before the match
                            Dim sSubstring As String

                            If nComment <> -1 Then
                                sSubstring = sUnmatched.Substring(nComment).TrimStart
                            Else

                                nComment = sExp.LastIndexOf(vbCrLf, nIndex)

                                If nComment <> -1 Then
                                    sSubstring = sExp.Substring(nComment, nIndex - nComment).TrimStart
                                Else
                                    sSubstring = sUnmatched
                                End If

                            End If

                            ' The quote and comment positions below are relative to sSubstring,
                            ' not to sExp.
                            Dim nQuote As Integer = sSubstring.IndexOf("""")
                            nComment = sSubstring.IndexOf("'")

                            'if quotes exist before the match value
                            If nQuote <> -1 Then

                                'get all the quotes and comments in the string before nIndex
                                Dim asQuotes() As String = CollectQuotes(sSubstring)
                                Dim anComment() As Integer = CollectComments(sSubstring)

                                ValidateQuotesOrComment( _
                                  asQuotes, _
                                  anComment)

                                anComment = CleanCommentsArray(anComment)

                                If anComment Is Nothing OrElse anComment.Length = 0 Then
                                    nComment = -1
                                Else
                                    nComment = anComment(anComment.Length - 1)

                                End If

                                If Not WordInQuotesOrComments(asQuotes, nComment, nIndex) Then
                                    sExp = ReplacePartOfString(nIndex, nIndex + nLength, _
                                      sExp, sOld.Trim, sNew.Trim)
                                End If

                            ElseIf nComment = -1 Then

                                ' No quote and no "'" in front of the match on this line, so the
                                ' match is code and is replaced. With a "'" but no quote, it lies
                                ' in a comment and is left alone.
                                sExp = ReplacePartOfString(nIndex, nIndex + nLength, sExp, sOld.Trim, sNew.Trim)

                            End If

                        End If

                    ElseIf sExp.Length = nIndex + nLength OrElse Not Char.IsLetterOrDigit(sExp.Chars(nIndex + nLength)) Then

                        sExp = ReplacePartOfString(nIndex, nIndex + nLength, sExp, sOld.Trim, sNew.Trim)

                    End If

                End If

                nStartPos = nIndex + nLength
                m = m.NextMatch

            End While

            Return sExp

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    '  FUNCTION   :	WordInQuotesOrComments(asQuotes() as string,  nLastComment as integer, nWord as integer) as boolean

    ' PURPOSE    :	checks if the word is located inside quotes or a comment
    ' *************************************************************
    Public Shared Function WordInQuotesOrComments(ByVal asQuotes() As String, ByVal nLastComment As Integer,
      ByVal nWord As Integer) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            ' Returns False only when no comment mark is left and every quote is closed. Any
            ' comment mark still left after ValidateQuotesOrComment counts as commenting out the
            ' word.
            Dim nEnd As Integer = -1
            Dim bQuote As Boolean

            'Case 1 (no quotes and nLastComment = -1)
            'Case 2 (Quotes and no comments)
            'Case 3 (No Quotes but comments)
            'Case 4 Quotes and comments

            If asQuotes Is Nothing OrElse asQuotes.Length = 0 Then
                bQuote = False
            Else

                'quotation pairs exist
                bQuote = True
                If asQuotes(asQuotes.Length - 1).IndexOf("|"c) = -1 Then
                    Dim nStart As Integer = CInt(asQuotes(asQuotes.Length - 1))
                Else
                    Dim nStart As Integer = CInt(asQuotes(asQuotes.Length - 1).Split("|"c)(0))
                    nEnd = CInt(asQuotes(asQuotes.Length - 1).Split("|"c)(1))
                End If

            End If

            'exp has no comments and no quotes, the string is not a string nor a comment
            If Not bQuote AndAlso nLastComment = -1 Then
                Return False

                'quotes and no comments: the word is in a string if the last quote is not closed
            ElseIf bQuote AndAlso nLastComment = -1 Then
                If nEnd = -1 Then
                    Return True
                End If
                Return False

            ElseIf Not bQuote Then
                Return True
            Else
                Return True
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    ' FUNCTION:CleanCommentsArray(anComment as Integer) as Integer[] 
    '  CleanCommentsArray(anComment()): removes all "-1" in the array.
    '              return newarr.
    ' ************************************************************
    Public Shared Function CleanCommentsArray(ByVal anComment() As Integer) As Integer()

        Dim sNativeInfo As String = String.Empty

        Try

            ' {3, -1, 9} gives {3, 9}; an array holding only -1 gives Nothing.
            Dim anNewArr() As Integer = Nothing
            Dim nCount As Integer

            If anComment Is Nothing Then Return Nothing

            For nCount = 0 To anComment.Length - 1

                If anComment(nCount) > -1 Then
                    If anNewArr Is Nothing Then
                        ReDim anNewArr(0)
                    Else
                        ReDim Preserve anNewArr(anNewArr.Length)
                    End If
                    anNewArr(anNewArr.Length - 1) = anComment(nCount)
                End If
            Next

            Return anNewArr

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    ' Function : validateQuotes(anComment() As integer)
    ' Goals    : removes the quote pairs which start after a comment.
    '             marks the comments inside a quotation pair with -1.
    '             removes the comments after an unclosed quote.
    ' *************************************************************
    Public Shared Sub ValidateQuotesOrComment(ByRef asQuotes() As String, ByRef anComments() As Integer)

        Dim sNativeInfo As String = String.Empty

        Try


            ' Worked case for 'x = "a'b" ' c': quotes {"4|8"}, comments {6, 10}. The mark at 6
            ' lies inside the literal and becomes -1. The mark at 10 follows the last pair, so the
            ' array is kept up to it and the sub ends with {-1, 10}.
            Dim nCount, nIndexComment, nIndexQuoteStart As Integer
            Dim nIndexQuoteEnd As Integer

            If asQuotes Is Nothing OrElse anComments Is Nothing Then Return

            For nCount = 0 To asQuotes.Length - 1

                If asQuotes(nCount).IndexOf("|"c) <> -1 Then
                    nIndexQuoteStart = CInt(asQuotes(nCount).Split("|"c)(0))
                    nIndexQuoteEnd = CInt(asQuotes(nCount).Split("|"c)(1))
                Else
                    nIndexQuoteStart = CInt(asQuotes(nCount).Split("|"c)(0))
                    nIndexQuoteEnd = -1
                End If

                For nIndexComment = 0 To anComments.Length - 1

                    If anComments(nIndexComment) > -1 Then

                        ' A quote that opens after a comment mark is comment text, so that pair
                        ' and all later ones are dropped.
                        If nIndexQuoteStart > anComments(nIndexComment) Then
                            'the quote starts inside a comment
                            If nCount = 0 Then
                                'special case 1. the comment is in the front of the quotation pair
                                asQuotes = Nothing
                            Else
                                'special case 2: else covers the comment before the last quotation pair
                                ReDim Preserve asQuotes(nCount - 1)
                            End If
                            Exit Sub
                        End If

                        If nIndexQuoteEnd > -1 AndAlso anComments(nIndexComment) < nIndexQuoteEnd Then
                            'remove comments inside the quotes
                            anComments(nIndexComment) = -1
                        ElseIf nIndexQuoteEnd = -1 Then
                            'removes comment characters after the unclosed quote
                            ReDim Preserve anComments(nIndexComment - 1)
                            Exit Sub
                        End If

                        If nIndexQuoteEnd > -1 AndAlso anComments(nIndexComment) > nIndexQuoteEnd Then

                            If nCount <> asQuotes.Length - 1 Then
                                Exit For
                            Else
                                ReDim Preserve anComments(nIndexComment)
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' *************************************************************
    ' Method Name:  CollectComments(ByVal sExp As String) As Integer[] 
    ' PrimaryUsage: Return a array of index numbers of where all the comment characters are located in code
    ' *************************************************************
    Public Shared Function CollectComments(ByVal sExp As String) As Integer()

        Dim sNativeInfo As String = String.Empty

        Try

            Dim anComment() As Integer = Nothing
            Dim nIndex As Integer = 0
            Dim nCommentPos As Integer

            ' Every "'" is listed, inside literals too; ValidateQuotesOrComment sorts them out.
            ' Nothing is returned when there is none.
            While nIndex < sExp.Length - 1

                nCommentPos = sExp.IndexOf("'"c, nIndex)

                'found comment
                If nCommentPos <> -1 Then

                    If anComment Is Nothing Then
                        ReDim anComment(0)
                    Else
                        ReDim Preserve anComment(anComment.Length)
                    End If

                    anComment(anComment.Length - 1) = nCommentPos
                    nIndex = nCommentPos + 1

                    'comment not found so return collected comment array
                Else
                    Return anComment

                End If

            End While

            Return anComment

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' *************************************************************
    ' Method Name:CollectQuotes(ByVal sExp As String) As String[]
    '  PrimaryUsage: Return a string array of the index of the opening quote and the
    '  index of the closing quote separated by a pipe for all the quoted strings in code.
    '  If the last quote is not closed, only its index is stored.
    ' *************************************************************
    Public Shared Function CollectQuotes(ByVal sExp As String) As String()

        Dim sNativeInfo As String = String.Empty

        Try

            Dim asQuotePair() As String = Nothing
            Dim nQuoteStart As Integer
            Dim nQuoteEnd As Integer
            Dim nIndex As Integer = 0

            ' For 'a "b" "c' the result is {"2|4", "6"}. A closed pair is stored as "start|end",
            ' and an unclosed last quote as its start alone.
            While nIndex < sExp.Length

                nQuoteStart = sExp.IndexOf(""""c, nIndex)

                If nQuoteStart <> -1 Then

                    nQuoteEnd = FindClosedQuote(sExp, nQuoteStart, False)

                    If asQuotePair Is Nothing Then
                        ReDim asQuotePair(0)
                    Else
                        ReDim Preserve asQuotePair(asQuotePair.Length)
                    End If

                    If nQuoteEnd = -1 Then

                        asQuotePair(asQuotePair.Length - 1) = (nQuoteStart.ToString)
                        Return asQuotePair

                    End If

                    asQuotePair(asQuotePair.Length - 1) = (nQuoteStart.ToString + "|" + _
                     nQuoteEnd.ToString)
                    nIndex = nQuoteEnd + 1
                Else
                    Return asQuotePair
                End If

            End While

            Return asQuotePair

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    ' FUNCTION FindClosedQuote(ByVal sExp As String, ByVal nstartPos As Integer, ByRef bFound As Boolean) As Integer
    ' PrimaryUsage: finds the closing quote of the quote at nStartPos, skipping escaped (doubled) quotes.
    ' Returns -1 if not found indicating a missing quote. The position of the closing quote is returned
    ' ************************************************************
    Public Shared Function FindClosedQuote(ByVal sExp As String, ByVal nStartPos As Integer, ByRef bFound As Boolean) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            Dim nOpen As Integer
            Dim sStack As New Stack
            bFound = False

            While bFound = False

                ' A doubled quote is an escaped quote inside the literal and is stepped over: in
                ' '"a""b"' the search from 0 skips the pair at 2-3 and returns 5.
                nOpen = sExp.IndexOf("""", nStartPos + 1)


                If nOpen <> -1 AndAlso nOpen < sExp.Length - 1 Then

                    If sExp.Chars(nOpen + 1) <> """"c Then
                        bFound = True
                        Return nOpen
                    Else
                        nStartPos = nOpen + 1
                    End If

                ElseIf nOpen = -1 Then
                    Return -1
                Else
                    'the closing quote is the last character
                    bFound = True
                    ' A quote in the last position has nothing after it to double it, so it closes
                    ' the literal.
                    Return nOpen
                End If

            End While


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ' *************************************************************
    '  FUNCTION   :	ReplacePartOfString(ByVal nStart as integer, byval nEnd as integer, byval sOriExp as string, byval sOld as string, byval sNew as string) as string
    ' PURPOSE    :	replaces sOld with sNew in the part of sOriExp between nStart and nEnd
    ' *************************************************************
    Friend Shared Function ReplacePartOfString(ByVal nStart As Integer, ByVal nEnd As Integer,
      ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String) As String

        Dim sFirstSubstring As String, sSecondSubstring As String

        'replace first matched pattern
        If Not (nStart = 0) Then
            sFirstSubstring = sOriExp.Substring(0, nStart)
            sSecondSubstring = sOriExp.Substring(nStart, nEnd - nStart)
        Else
            sFirstSubstring = ""
            If nEnd < sOriExp.Length Then
                sSecondSubstring = sOriExp.Substring(0, nEnd)
            Else
                sSecondSubstring = sOriExp.Substring(0, sOriExp.Length)
            End If
        End If

        Dim sLastSubstring As String

        If nEnd < sOriExp.Length Then
            sLastSubstring = sOriExp.Substring(nEnd, sOriExp.Length - nEnd)
        Else
            sLastSubstring = ""
        End If

        ' The span is lower-cased before sOld is replaced, so the match ignores case and the rest
        ' of the span comes back lower-cased too.
        sSecondSubstring = sSecondSubstring.ToLower.Replace(sOld.ToLower.Trim, sNew.Trim)
        sOriExp = sFirstSubstring + sSecondSubstring + sLastSubstring

        Return sOriExp

    End Function

    ''' <summary>
    ''' GetBracketType maps these values to "[|]", "(|)" and "{|}".
    ''' </summary>
    Public Enum enumBracketType
        enumSquare = 0
        enumParenthesis = 1
        enumCurly = 2
    End Enum


End Class
