''' <summary>
''' Holds shared parser helpers: a per-variable declaration record, a status setter that keeps only
''' the first error, seeding of built-in variables into a symbol table, and a type-to-prefix naming
''' scheme. SetDefaultVariables calls GetReturnVarName, which calls HungarianPrefix, so the return
''' variable's key follows that prefix table.
''' </summary>
Module modGlobalTypes
    Friend Structure TypeDeclInfo
        Public sVarName As String
        Public oType As System.Type
        Public bDetermined As Boolean
        Public bReassign As Boolean
        Public bNeverAssigned As Boolean
        Public bParam As Boolean
        Public oBarOffsetExpr As CExprOperator
        ''' <summary>
        ''' Shorter form that forwards to the full constructor with no bar-offset expression.
        ''' </summary>
        Public Sub New(ByVal sVarName As String, bDetermined As Boolean, bReassign As Boolean, bNeverAssigned As Boolean, oType As Type)
            Me.New(sVarName, bDetermined, bReassign, bNeverAssigned, oType, Nothing)
        End Sub
        Public Sub New(ByVal sVarName As String, bDetermined As Boolean, bReassign As Boolean, bNeverAssigned As Boolean, oType As Type, oBarOffsetExpr As CExprOperator)
            Me.sVarName = sVarName
            Me.bDetermined = bDetermined
            Me.bReassign = bReassign
            Me.bNeverAssigned = bNeverAssigned
            ' Neither constructor takes bParam, so it always starts False and must be set after
            ' construction.
            bParam = False
            Me.oType = oType
            Me.oBarOffsetExpr = oBarOffsetExpr
        End Sub
    End Structure


    Friend Const NUMRECVAR As String = "NumRec"
    Friend Const ALIGNVARSAT As Integer = 48
    ''' <summary>
    ''' Records only the first failure: once bOK is False, later calls change nothing. nLineNumber
    ''' is zero-based, so 4 is stored as 5 with message "Line: 5; ...". No value is returned, so the
    ''' result is always False.
    ''' </summary>
    Friend Function SetStatus(oInfo As CParseInfo, ByVal nLineNumber As Integer, ByVal sMessage As String) As Boolean

        If oInfo.oStatus.bOK Then
            oInfo.oStatus.bOK = False
            oInfo.oStatus.nLineNumber = nLineNumber + 1
            oInfo.oStatus.sErrorMsg = "Line: " & (nLineNumber + 1).ToString & "; " + sMessage
        End If
    End Function

    ''' <summary>
    ''' Does nothing when colVars is Nothing. The indexer assignments overwrite entries with the
    ''' same key, so any existing "Close" or "Bar" entry is replaced.
    ''' </summary>
    Friend Sub SetDefaultVariables(ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oReturnType As Type)

        If Not (colVars Is Nothing) Then
            ' Put default variables
            colVars("Open") = New TypeDeclInfo("Open", True, False, False, GetType(Single()), Nothing)
            colVars("High") = New TypeDeclInfo("High", True, False, False, GetType(Single()), Nothing)
            colVars("Low") = New TypeDeclInfo("Low", True, False, False, GetType(Single()), Nothing)
            colVars("Close") = New TypeDeclInfo("Close", True, False, False, GetType(Single()), Nothing)
            colVars("Volume") = New TypeDeclInfo("Volume", True, False, False, GetType(Single()), Nothing)
            colVars("Bar") = New TypeDeclInfo("Bar", True, False, False, GetType(Integer), Nothing)
            colVars(NUMRECVAR) = New TypeDeclInfo(NUMRECVAR, True, False, False, GetType(Integer), Nothing)
            ' Default signals
            colVars("LongSignal") = New TypeDeclInfo("LongSignal", True, False, False, GetType(Integer), Nothing)
            colVars("ShortSignal") = New TypeDeclInfo("ShortSignal", True, False, False, GetType(Integer), Nothing)
            colVars("ExitSignal") = New TypeDeclInfo("ExitSignal", True, False, False, GetType(Integer), Nothing)

            If Not (oReturnType Is Nothing) Then
                ' For a Single return type the key and name are both "fReturn".
                colVars(GetReturnVarName(oReturnType)) = New TypeDeclInfo(GetReturnVarName(oReturnType), True, False, False, oReturnType, Nothing)
            End If
        End If
    End Sub

    Friend Function HungarianPrefix(ByVal oType As System.Type) As String
        ' Select Case on True tests each condition in order, and the first true one wins.
        Const bTrue = True
        Select Case bTrue
            ' This check must come first, since the IsArray test below would fail on Nothing.
            Case oType Is Nothing : Return ""
            Case oType Is GetType(Single) : Return "f"
            Case oType Is GetType(Single()) : Return "af"
            Case oType Is GetType(Boolean) : Return "b"
            Case oType Is GetType(Boolean()) : Return "ab"
            Case oType Is GetType(Integer) : Return "n"
            Case oType Is GetType(Integer()) : Return "an"
            Case oType Is GetType(Double) : Return "dbl"
            Case oType Is GetType(Double()) : Return "adbl"
            Case oType Is GetType(String) : Return "s"
            ' Any array type not listed above gets "ao", and every other type gets "o".
            Case oType.IsArray : Return "ao"
            Case Else : Return "o"
        End Select
    End Function
    Friend Function GetReturnVarName(ByVal oReturnType As Type) As String
        ' Returns "" for Nothing, whereas HungarianPrefix alone would still add "Return".
        If oReturnType Is Nothing Then Return ""
        Return HungarianPrefix(oReturnType) & "Return"
    End Function

End Module
