Option Compare Text

''' <summary>
''' All members are Shared and no fields are declared, so all working state travels in the
''' CParseInfo passed to each call.
''' </summary>
Class CBaronizer

#Region "User Interface"

    ''' <summary>
    ''' Returns the assembled sections, or an empty CStatements once any pass has set
    ''' oInfo.oStatus.bOK to False. bOptimizeCode enables hoisting; when it is False, no top-level
    ''' statement goes through ProcessLine and all of them stay in the loop body.
    ''' </summary>
    Friend Shared Function Baronize(ByVal oInfo As CParseInfo, ByVal oVBA As CStatements, bOptimizeCode As Boolean) As CStatements
        ' ==== 1st parse: Set variable types and statement parsing
        Dim colTempVars As New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase)
        Dim oStatement As CStatementBase
        Dim i As Integer = 0
        ' Collects statements that the final ConvertToBarExpression pulls out of the remaining
        ' loop body; they are put at the head of that body.
        Dim oBarExpr As New CStatements

        ' Step 1 - Set the types of variables without passing the code.
        DetermineVariableType(oInfo, oVBA.Statements, oInfo.oReturnType, colTempVars)

        ' Step 2: Do Statement translation, array translation, etc
        AddPreamble(oInfo)
        ' Runs after AddPreamble so that the default variables are already in oInfo.colVars when
        ' duplicates are checked; each handled declaration is replaced by an empty statement,
        ' which RemoveEmpty then drops.
        ProcessDeclarations(oInfo, DirectCast(oVBA, CStatementBase), colTempVars)
        ' Runs before ValidateFunctionCalls, so a _plot call is validated with its extra leading
        ' Bar argument.
        ProcessPlotCalls(DirectCast(oVBA, CStatementBase))
        ' Stops at the first call whose name resolves but whose argument count is rejected;
        ' unknown names are not reported here.
        ValidateFunctionCalls(oInfo, oVBA)

        ' Remove any empty statements
        oVBA.RemoveEmpty()

        ' A SetStatus failure in any of the passes above abandons generation, and no partial code
        ' is returned.
        If oInfo.oStatus.bOK = False Then
            Return New CStatements()
        End If

        ' Marks the statements added to these sections so far that lack a source line with -2,
        ' before hoisting adds more; later additions get real lines from SetUnassignedLineNumbers
        ' calls that pass the line of the expression being pulled.
        oInfo.oDeclarations.SetUnassignedLineNumbers(-2)
        oInfo.oLoop.SetUnassignedLineNumbers(-2)
        oInfo.oParsed.SetUnassignedLineNumbers(-2)
        oInfo.oPreamble.SetUnassignedLineNumbers(-2)
        oInfo.oReturnCode.SetUnassignedLineNumbers(-2)

        ' i only advances when a statement is kept, because hoisting removes the statement from
        ' oVBA and the next one moves into position i.
        While oVBA.Count > 0 AndAlso i < oVBA.Count
            oStatement = oVBA(i)

            ' Make sure it's not a return statement or that there is had a code input into it.
            If IsReturnStatement(oStatement) = False AndAlso _
            PriorCodeUse(oStatement, oVBA, i) = False AndAlso _
            AnyCodeAssignments(oStatement, Nothing, oVBA, i) = False AndAlso _
            bOptimizeCode = True Then

                ' A statement is hoisted only when optimisation is on, it contains no return, no
                ' earlier statement in the block mentions the variable it assigns, and no other
                ' statement assigns the variables it touches. For example, a lone x = Close + 1 is
                ' hoisted, but not if another statement also assigns x. ProcessLine adds the
                ' hoisted form to oParsed, inside its own bar loop where one is needed.
                ProcessLine(oInfo, oStatement, False)
                ' Removing without advancing i keeps the scan on the statement that follows.
                oVBA.Remove(i)
                Continue While
            End If

            ' A kept statement only has its function calls pulled (bFuncCallsOnly True), nested
            ' statements included; the code that evaluates the temporaries goes to oParsed, ahead
            ' of the loop.
            PullExpressions(oInfo, oInfo.oParsed, oStatement, True, False, True)

            ' Advancing here, after processing, is what moves the scan past a statement that stays
            ' in the loop.
            i = i + 1
        End While

        ' Condense for loop statements into a single loop
        CondenseForLoops(oInfo.oParsed)

        ' Runs after hoisting, so only returns left in the loop body are handled; a final simple
        ' return may move to oReturnCode, and the rest become jumps to ReturnLabel.
        ProcessReturn(oInfo, oVBA)

        ' If hoisting and return handling emptied the block, no main loop is emitted and
        ' GenerateCode leaves out the Loop section.
        If oVBA.Count > 0 Then
            ' insert assign-prior statements
            oVBA = AddPriorBarAssignments(oInfo, oVBA)

            ' Converts the remaining body to per-bar form with every flag on. Array variables
            ' become v[Bar], bar offsets get guard Ifs, and any statements they need first are
            ' gathered in oBarExpr.
            ConvertToBarExpression(oInfo, DirectCast(oVBA, CStatementBase), oBarExpr, True, True, True, True)
            If oBarExpr.Count > 0 Then
                ' Putting them first keeps the pulled statements ahead of the code that reads
                ' their temporaries.
                oVBA.Insert(0, oBarExpr)
            End If
            ' Target of the Goto statements made by ProcessReturn; because it is the last
            ' statement of the loop body, a return ends the work for the current bar only.
            oVBA.Add(New CStatementLiteral("ReturnLabel:", 0))

            ' Wraps the whole remaining body in one loop over Bar from oInfo.sStartRec to
            ' oInfo.sEndRec and stores it as the Loop section.
            oInfo.oLoop.Add(New CStatementForLoop(New CExprVariableReference("Bar"), New CExprLiteral(oInfo.sStartRec), New CExprLiteral(oInfo.sEndRec), oVBA, True))

        End If

        ' Even with an empty oVBA this still yields the preamble, the declarations, the hoisted
        ' code and the return code.
        Return GenerateCode(oInfo)

    End Function

#End Region

#Region "1st Parse - Process on a line by line bases to determine the language structure."

    ''' <summary>
    ''' Hoists one statement into oInfo.oParsed. An assignment outside any conditional context is
    ''' added there in processed form, and its slot is set to an empty statement. An assignment
    ''' inside If/Select/For/Loop is rewritten in place. A compound statement has its children
    ''' processed recursively with bTop False; at the top level the whole statement is then added
    ''' inside a bar loop. Changes reach the caller through the ByRef parameter.
    ''' </summary>
    Private Shared Sub ProcessLine(ByVal oInfo As CParseInfo, ByRef oStatement As CStatementBase, ByVal bWithinConditional As Boolean, Optional bTop As Boolean = True)
        Dim asInit As CStatementBase()
        Dim bAddForLoop As Boolean
        Dim bIsPlainSelfReferer As Boolean
        Dim oOffset As CExprBase

        ' ==== Determine type of statement
        If TypeOf oStatement Is CStatementEmpty Then Return
        If TypeOf oStatement Is CStatementPragma Then Return
        If oStatement.GenerateCode.Trim.Length = 0 Then Return

        If TypeOf oStatement Is CStatementLiteral Then
            ' A licteral - add it to the code at the top level; nested, it stays within its parent
            If bTop = True Then oInfo.oParsed.Add(oStatement)
            Return
        End If

        ' The self-reference test is made on the original right side, before PullFunctionCalls or
        ' CheckArguments rewrite it.
        If TypeOf oStatement Is CStatementAssignment Then
            ' Check if the statement is of the form "a = a + 1" in which the right value
            ' is only referring to the left value (no array reference).  
            ' This to avoid trying to seperate it out into a temping variable.
            bIsPlainSelfReferer = IsPlainSelfReferer(oInfo, DirectCast(oStatement, CStatementAssignment))

            ' Inside a conditional context the assignment is rewritten in place rather than
            ' hoisted. Its calls are pulled into oParsed, its arguments are checked, its array
            ' references become v[Bar], and a bar-offset guard If is added around it; the bar loop
            ' that wraps the top-level parent supplies the iteration.
            If bWithinConditional = True Then
                PullFunctionCalls(oInfo, oInfo.oParsed, DirectCast(oStatement, CExprBase), False)
                CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, True)
                ' The guard is computed before conversion, while the bar offset operators are
                ' still in the tree.
                oOffset = DetermineBarOffsetExpr(oInfo, oStatement, True)
                ConvertToBarExpression(oInfo, oStatement, oInfo.oParsed, False, False, False, True)
                If oOffset IsNot Nothing Then
                    oStatement = New CStatementIf(oOffset, oStatement)
                End If
                Return
            End If

            ' When the target itself refers to Bar, for example through an indexer flagged as a
            ' bar expression, the result is emitted inside a bar loop in any case.
            If ContainsBarReference(DirectCast(oStatement, CStatementAssignment).LeftExpression) = True Then
                'Normal conditional assignment
                CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, True)
                oStatement = ProcessAssignment(oInfo, DirectCast(oStatement, CStatementAssignment), bIsPlainSelfReferer)
                ' ProcessAssignment may already return a bar loop; wrapping only otherwise keeps
                ' the result a single bar loop.
                If TypeOf oStatement IsNot CStatementForLoop OrElse DirectCast(oStatement, CStatementForLoop).IsBarLoop = False Then
                    ConvertToBarExpression(oInfo, (oStatement), oInfo.oParsed, False, True, False, True)
                    oStatement = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement)
                End If
            Else
                ' An assignment to a target without Bar first has its function calls pulled into
                ' oParsed.
                PullExpressions(oInfo, oInfo.oParsed, oStatement, True, False, False)

                ' A True result means CheckArguments already replaced the statement with a bar
                ' loop holding the generated code and the assignment, so ProcessAssignment is
                ' skipped and that loop is added as it is.
                If CheckArguments(oInfo, oInfo.oParsed, oStatement, Nothing, False, False) = False Then
                    ' The Bar test is taken before ProcessAssignment rewrites the statement; when
                    ' ProcessAssignment returns the assignment unchanged, this flag alone decides
                    ' whether a bar loop is added.
                    bAddForLoop = ContainsBarReference(oStatement)
                    oStatement = ProcessAssignment(oInfo, DirectCast(oStatement, CStatementAssignment), bIsPlainSelfReferer)
                    If bAddForLoop = True Then
                        If TypeOf oStatement IsNot CStatementForLoop OrElse DirectCast(oStatement, CStatementForLoop).IsBarLoop = False Then
                            oStatement = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement)
                        End If
                    End If
                End If
            End If

            ' The processed form goes to oParsed and the original slot is emptied, so a nested
            ' assignment does not also stay in its parent.
            oInfo.oParsed.Add(oStatement)
            oStatement = New CStatementEmpty()

        Else
            ' Once inside an If, Select Case, For or Loop statement, the children count as
            ' conditional, so their assignments stay in place instead of being hoisted one by one.
            bWithinConditional = bWithinConditional OrElse TypeOf oStatement Is CStatementIf OrElse TypeOf oStatement Is CStatementSelectCase OrElse TypeOf oStatement Is CStatementForLoop OrElse TypeOf oStatement Is CStatementLoop

            'Check function calls to make sure we have the right number of arguments
            PullExpressions(oInfo, oInfo.oParsed, oStatement, bWithinConditional, False, False)
            CheckArguments(oInfo, oInfo.oParsed, (oStatement), Nothing, True, False)

            'Iterate through each child statement and call ProcessLine for it.
            asInit = oStatement.TopStatements
            ' Children are processed through the array copy with bTop False; assigning asInit back
            ' stores any child that was replaced or emptied.
            For i As Integer = 0 To asInit.Length - 1
                ProcessLine(oInfo, asInit(i), bWithinConditional, False)
            Next
            oStatement.TopStatements = asInit

            'Convert arrays to bar expressions, adding if-conditional if bar offset.
            ConvertToBarExpression(oInfo, oStatement, oInfo.oParsed, False, False, False, True)

            ' Only the outermost statement is wrapped in a bar loop; nested compound statements
            ' remain inside it.
            If bTop = True Then
                oInfo.oParsed.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement))
            End If


        End If

    End Sub

    ''' <summary>
    ''' True when the expression is the variable Bar (case-insensitive), an array indexer whose
    ''' IsBarExpression is set, or contains either at any depth. For an indexer the flag alone
    ''' decides, and its children are not searched.
    ''' </summary>
    Private Shared Function ContainsBarReference(ByVal oExpr As CExprBase) As Boolean

        If TypeOf oExpr Is CExprVariableReference Then
            If StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, "Bar", CompareMethod.Text) = 0 Then
                Return True
            Else
                Return False
            End If
        End If

        If TypeOf oExpr Is CExprArrayIndexer Then
            Return CType(oExpr, CExprArrayIndexer).IsBarExpression
        End If

        ' Other nodes are searched through their direct children, depth first, stopping at the
        ' first match.
        Dim aoExprs As CExprBase() = oExpr.TopExpressions
        For i As Integer = 0 To aoExprs.Length - 1
            If ContainsBarReference(aoExprs(i)) = True Then Return True
        Next
        Return False

    End Function

#End Region

#Region "1st Parse Functions - Generate code and condense for loops"

    ''' <summary>
    ''' Concatenates the sections in a fixed order: preamble, a stack-depth check, declarations,
    ''' hoisted code, the bar loop and the return code. Each section comes under a header literal
    ''' and is skipped when empty. The stack-depth check is always emitted and throws
    ''' StackOverflowException when the call stack has more than 1000 frames.
    ''' </summary>
    Private Shared Function GenerateCode(ByVal oInfo As CParseInfo) As CStatements
        Dim oCode As New CStatements()

        If oInfo.oPreamble.Count() > 0 Then
            oCode.Add(New CStatementLiteral("' ==== Preamble ===="))
            oCode.Append(oInfo.oPreamble)
        End If

        oCode.Add(New CStatementLiteral(""))
        oCode.Add(New CStatementLiteral("' ==== Check for Stackoverflows ===="))
        oCode.Add(New CStatementLiteral("If (New StackTrace).FrameCount>1000 Then Throw New StackOverflowException(""VBA: Too many recursive calls"")"))

        If oInfo.oDeclarations.Count() > 0 Then
            oCode.Add(New CStatementLiteral(" "))
            oCode.Add(New CStatementLiteral("' ==== User Declarations ===="))
            oCode.Append(oInfo.oDeclarations)
        End If

        If oInfo.oParsed.Count() > 0 Then
            oCode.Add(New CStatementLiteral(" "))
            oCode.Add(New CStatementLiteral("' ==== Pulled out of loop ===="))
            oCode.Append(oInfo.oParsed)
        End If

        If oInfo.oLoop.Count() > 0 Then
            oCode.Add(New CStatementLiteral(" "))
            oCode.Add(New CStatementLiteral("' ==== Loop ===="))
            oCode.Append(oInfo.oLoop)
        End If

        ' Add the "Return" code
        If oInfo.oReturnCode.Count() > 0 Then
            oCode.Add(New CStatementLiteral(" "))
            oCode.Add(New CStatementLiteral("' ==== Return ===="))
            oCode.Append(oInfo.oReturnCode)
        End If

        Return oCode
    End Function

    ''' <summary>
    ''' Merges each run of adjacent bar loops in oParsed into the first loop of the run, so
    ''' consecutive hoisted statements share one pass over the bars. A non-bar loop or any other
    ''' statement ends a run. For example [literal, L1, L2, assignment, L3] becomes [literal, L1
    ''' holding the bodies of L1 and L2, assignment, L3].
    ''' </summary>
    Private Shared Sub CondenseForLoops(ByVal oParsed As CStatements)
        Dim oStatement As CStatementBase
        Dim oForLoop As CStatementForLoop
        Dim oPriorForLoop As CStatementForLoop = Nothing
        Dim oLoopStatements As CStatements
        Dim i As Integer = 0

        While i < oParsed.Count()
            oStatement = oParsed(i)

            ' ==== Determine type of statement
            If TypeOf oStatement Is CStatementForLoop = True Then
                oForLoop = DirectCast(oStatement, CStatementForLoop)
                If oForLoop.IsBarLoop = True AndAlso oPriorForLoop Is Nothing = True Then
                    oPriorForLoop = oForLoop
                ElseIf oForLoop.IsBarLoop = True AndAlso oPriorForLoop IsNot Nothing Then
                    ' The later loop's body is appended in order, which keeps statement order
                    ' within the run.
                    oLoopStatements = oForLoop.LoopStatement
                    For j As Integer = 0 To oLoopStatements.Count() - 1
                        oPriorForLoop.LoopStatement.Add(oLoopStatements(j))
                    Next
                    oParsed.Remove(i)
                    ' Stepping back after the removal makes the following increment land on the
                    ' same index, which now holds the next statement.
                    i = i - 1
                Else
                    ' A loop that is not a bar loop breaks the run.
                    oPriorForLoop = Nothing
                End If
            Else
                oPriorForLoop = Nothing
            End If
            i = i + 1
        End While


    End Sub


#End Region

#Region "1st Parse Functions - Pull expressions to allow for lookbacks"

    ''' <summary>
    ''' Moves function calls out of a statement into temporaries and appends the code that evaluates
    ''' them to oCode; when bFuncCallsOnly is False, simple non-literal subexpressions are moved
    ''' too. Each moved piece is replaced by a variable reference. The loop repeats until a pass
    ''' changes nothing, because a call is only pulled when none of its arguments was pulled in the
    ''' same call. Returns True if any pass changed something.
    ''' </summary>
    Private Shared Function PullExpressions(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByRef oStatement As CStatementBase, ByVal bFuncCallsOnly As Boolean, ByVal bInForLoop As Boolean, ByVal bRecurseStatements As Boolean) As Boolean
        Dim aoExpr As CExprBase()
        Dim oExpr As CExprBase
        Dim bFound As Boolean
        Dim bChanged As Boolean
        Dim oStatementAssignment As CStatementAssignment
        Dim asInit As CStatementBase()

        bFound = False
        Do
            bChanged = False
            If TypeOf oStatement Is CStatementAssignment Then
                oStatementAssignment = DirectCast(oStatement, CStatementAssignment)
                oExpr = oStatementAssignment.RightExpression

                ' An assignment whose right side has no function call, is array-valued, and is
                ' neither a literal nor a bare variable is kept whole instead of being split into
                ' temporaries.
                If IsSimpleExpression(oExpr) = True AndAlso IsArrayExpression(oInfo, oExpr) = True AndAlso IsLiteralExpression(oExpr) = False AndAlso TypeOf oExpr IsNot CExprVariableReference Then
                    ' Don't pull it if it is of the form:  a = a + (simple) or a = (simple) + a
                Else

                    'Pull apart the right expression
                    If bFuncCallsOnly = False Then
                        bChanged = PullSimpleExpressions(oInfo, oCode, False, oExpr, bInForLoop)
                    End If
                    ' Children are pulled first and the array is written back before the whole
                    ' right side is tried, so an outer call sees its arguments already replaced by
                    ' temporaries.
                    aoExpr = oExpr.TopExpressions
                    bChanged = bChanged Or PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
                    oExpr.TopExpressions = aoExpr
                    bChanged = bChanged Or PullFunctionCalls(oInfo, oCode, oExpr, bInForLoop)
                    ' RightExpression is reassigned because pulling can replace the top expression
                    ' itself with a variable reference.
                    DirectCast(oStatement, CStatementAssignment).RightExpression = oExpr
                End If

            Else
                'Get top level expressions.
                If TypeOf oStatement Is CStatementCall Then
                    ' For a call statement the arguments sit under its single function-call
                    ' expression, so the arguments are pulled and the called procedure itself is
                    ' not.
                    aoExpr = oStatement.TopExpressions(0).TopExpressions
                Else
                    aoExpr = oStatement.TopExpressions
                End If

                'Pull apart the expressions
                For i As Integer = 0 To aoExpr.Length - 1
                    If bFuncCallsOnly = False Then
                        bChanged = bChanged Or PullSimpleExpressions(oInfo, oCode, False, aoExpr(i), bInForLoop)
                    End If
                Next

                'Pull out the function calls in each of the expressions
                For i As Integer = 0 To aoExpr.Length - 1
                    bChanged = bChanged Or PullFunctionCalls(oInfo, oCode, aoExpr(i), bInForLoop)
                Next

                'reset the expression
                If TypeOf oStatement Is CStatementCall Then
                    oStatement.TopExpressions(0).TopExpressions = aoExpr
                Else
                    oStatement.TopExpressions = aoExpr
                End If

                'Iterate throught each inner statement if we haven't changed anything
                If bChanged = False Then
                    ' Child statements are only visited once this statement's own expressions are
                    ' stable, and a change in a child triggers another full pass.
                    If bRecurseStatements = True Then
                        asInit = oStatement.TopStatements
                        For i As Integer = 0 To asInit.Length - 1
                            bChanged = bChanged Or PullExpressions(oInfo, oCode, asInit(i), bFuncCallsOnly, bInForLoop, bRecurseStatements)
                        Next
                        oStatement.TopStatements = asInit
                    End If
                End If
            End If
            bFound = bFound Or bChanged
        Loop While bChanged = True

        Return bFound
    End Function

    ''' <summary>
    ''' Replaces a function-free subexpression with a temporary. The first simple subtree met on the
    ''' way down is evaluated into a new variable and its slot gets the reference, unless the
    ''' subtree is literal-only or a bare variable and bForce is False. Array-valued or
    ''' Bar-referencing subtrees get an array temporary sized NumRec-1, a per-bar assignment and,
    ''' when bar offsets occur, a guard If. Other subtrees get a scalar temporary assigned once.
    ''' </summary>
    Private Shared Function PullSimpleExpressions(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByVal bForce As Boolean, ByRef oExpr As CExprBase, ByVal bInForLoop As Boolean) As Boolean
        Dim bFound As Boolean
        Dim aoExpr As CExprBase()
        Dim sVarName As String
        Dim oType As Type
        Dim oStatement As CStatementBase
        Dim oForLoop As CStatementForLoop
        Dim oOffset As CExprOperator

        bFound = False
        If oExpr Is Nothing = True Then
            Return False
        End If

        ' Determine if it is a simple expression - one that isn't self-referring.  An example of complex expression is abs(a)+2.  Simple is, abs(a) or a+2.
        If IsSimpleExpression(oExpr) = True Then
            ' AndAlso binds tighter than OrElse, so this reads bForce OrElse (not literal AndAlso
            ' not a bare variable): a + 2 is pulled, while 2 or a alone is not.
            If bForce = True OrElse IsLiteralExpression(oExpr) = False AndAlso TypeOf oExpr IsNot CExprVariableReference Then
                ' ==== Pull out expression to own temp variable
                'Determine name of temporary variable
                bFound = True
                ' The temporary takes the inferred type; Close + 1, for instance, infers Single()
                ' through DetermineReturnType.
                oType = DetermineReturnType(oInfo, oExpr)
                sVarName = UniqueName(oInfo, HungarianPrefix(oType) & "Expr")

                If IsArrayExpression(oInfo, oExpr) Or ContainsBarReference(oExpr) = True Then
                    ' The guard is computed before conversion removes the bar offset operators.
                    oOffset = DetermineBarOffsetExpr(oInfo, oExpr, True)
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oType, oOffset))
                    ' Array temporaries are declared with the NumRec-1 bound, so there is one slot
                    ' per record.
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))
                    ' ==== Replace the given expression with a reference to the new temp variable
                    ConvertToBarExpression(oInfo, oExpr, oCode, True, True, True, False)
                    ' An array-typed temporary is written per slot as temp[Bar]; a temporary whose
                    ' inferred type is not an array is assigned directly.
                    If oType.IsArray = True Then
                        oStatement = New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")), oExpr)
                    Else
                        oStatement = New CStatementAssignment(New CExprVariableReference(sVarName), oExpr)
                    End If
                    If oOffset Is Nothing = False Then
                        oStatement = New CStatementIf(oOffset, oStatement)
                    End If

                    ' Reference comparison: only code destined for oParsed, which runs outside the
                    ' main loop, gets its own bar loop; other lists receive the bare statement and
                    ' their caller places it.
                    If oCode Is oInfo.oParsed Then
                        ' ==== Add the statement to evaluate the expression to the bar-expression
                        oForLoop = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement)
                        oForLoop.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                        oCode.Add(oForLoop)

                    Else
                        ' ==== Add the statement to evaluate the expression.
                        oStatement.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                        oCode.Add(oStatement)
                    End If
                Else
                    ' Scalar temporaries are declared without a bound and assigned once, wherever
                    ' oCode puts the assignment.
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oType))
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, Nothing))
                    ' ==== Add the statement to evaluate the expression.
                    oStatement = New CStatementAssignment(New CExprVariableReference(sVarName), oExpr)
                    oStatement.SetUnassignedLineNumbers(oExpr.SourceLineNumber)
                    oCode.Add(oStatement)
                End If
                ' The caller's tree now refers to the temporary through the ByRef parameter.
                oExpr = New CExprVariableReference(sVarName)
            End If

        Else
            ' ==== Recursively pull the pieces into their own expressions.
            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                ' Children are pulled independently, and the result is True if any child was
                ' pulled.
                bFound = bFound Or PullSimpleExpressions(oInfo, oCode, False, aoExpr(i), bInForLoop)
            Next
            oExpr.TopExpressions = aoExpr

        End If
        Return bFound
    End Function

    ''' <summary>
    ''' Pulls calls from each slot of the array. Elements are passed ByRef, so replaced children are
    ''' visible in the array, which the caller writes back into the parent.
    ''' </summary>
    Private Shared Function PullFunctionCalls(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByVal aoExpr As CExprBase(), ByVal bInForLoop As Boolean) As Boolean
        Dim bFound As Boolean

        bFound = False
        If aoExpr Is Nothing = True Then
            Return False
        End If

        'Iterate through all of the function calls in the expression to change them to variables.
        For i As Integer = 0 To aoExpr.Length - 1
            bFound = bFound Or PullFunctionCalls(oInfo, oCode, aoExpr(i), bInForLoop)
        Next

        Return bFound
    End Function

    ''' <summary>
    ''' Replaces a function call with a temporary that holds its result and appends the evaluating
    ''' code to oCode. Arguments are handled first; if any argument was pulled, this call is left
    ''' for the caller's next pass, so nesting is unwound one level per pass. A call is only pulled
    ''' when its name is non-empty, is a valid identifier, and every variable in the call passes
    ''' IsDetermined.
    ''' </summary>
    Private Shared Function PullFunctionCalls(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByRef oExpr As CExprBase, ByVal bInForLoop As Boolean) As Boolean
        Dim aoExpr As CExprBase()
        Dim oFuncCall As CExprFunctionCall
        Dim oOffset As CExprOperator
        Dim aoArgTypes As Type()
        Dim oReturnType As Type
        Dim sVarName As String
        Dim bFound As Boolean

        bFound = False
        If oExpr Is Nothing = True Then Return False

        'Make sure the parameters do not have function calls in them.
        Dim nSourceLineNumber As Integer = oExpr.SourceLineNumber

        ' ==== verify that the arguments have been pulled
        aoExpr = oExpr.TopExpressions
        bFound = PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
        oExpr.TopExpressions = aoExpr

        ' ==== Pull this function from the expression
        If bFound = False AndAlso TypeOf oExpr Is CExprFunctionCall = True Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            'If a function call to a bar function, or variable, then get its arguments and make sure it isn't a reference to a variable.
            If oFuncCall.FunctionName.Length > 0 AndAlso IsDetermined(oInfo, oFuncCall) = True AndAlso CTokenize.IsName(oFuncCall.FunctionName, False) = True Then

                'Get function argument types for future calls
                GetArgType(oInfo, oFuncCall, aoArgTypes, oReturnType)

                ' Calls that return arrays are cached in colFuncVar by call expression, so an
                ' identical call found later reuses the same temporary and is evaluated only once;
                ' a missing return type is taken as Single().
                If IsArrayExpression(oInfo, oFuncCall) = True Then
                    'If an array type, check to see if we already have a temp variable for it, and if so, then use it.
                    If oReturnType Is Nothing = True Then oReturnType = GetType(Single())
                    If oInfo.colFuncVar.ContainsKey(oFuncCall) = True Then
                        sVarName = oInfo.colFuncVar(oFuncCall)
                    Else
                        'Create a temp variable for the function call
                        sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) & oFuncCall.FunctionName.ToUpper)
                        ' The key stored is a clone of the call, taken before its arguments are
                        ' converted below.
                        oInfo.colFuncVar.Add(oFuncCall.Clone(), sVarName)

                        'Create the entry in theh variable list for the temp variable                     
                        oOffset = DetermineBarOffsetExpr(oInfo, oFuncCall, True)
                        oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oReturnType, oOffset))
                        oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oReturnType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))

                        'Modify all of the arguments to be a bar expression, converting from VBA array access to ART array access.  Example: dif(x,y) to x[bar], y[bar]
                        If ConvertArgumentsToBarExpression(oInfo, oFuncCall, True) = True Then
                            CheckArguments(oInfo, oCode, DirectCast(oFuncCall, CExprBase), oReturnType, False, False)
                            ' bar expressions - going to be an array
                            If bInForLoop = True Then
                                oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))
                            Else
                                ' Create a statement to evaluate this function call.
                                If oOffset Is Nothing = True Then
                                    oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall)))
                                Else
                                    oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementIf(oOffset, New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))))
                                End If
                            End If
                        Else
                            ' no bar expressions - scalar expression
                            CheckArguments(oInfo, oCode, DirectCast(oFuncCall, CExprBase), oReturnType, False, False)
                            oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))
                        End If
                    End If
                    ' Replace the expression with a variable reference
                    oExpr = New CExprVariableReference(sVarName)
                    bFound = True

                Else
                    'Not an array type function.  Create a temp variable for it, add the statement to the bar code, and replace the expression with a variable reference
                    If oReturnType Is Nothing = True Then oReturnType = GetType(Single)
                    ' Scalar calls are not cached, so each occurrence gets its own temporary;
                    ' Single is assumed when no return type is known.
                    sVarName = UniqueName(oInfo, HungarianPrefix(oReturnType) & oFuncCall.FunctionName.ToUpper)

                    'Create the entry in theh variable list for the temp variable
                    oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oReturnType, DetermineBarOffsetExpr(oInfo, oFuncCall, True)))
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oReturnType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, Nothing))

                    ' Outside an existing loop the evaluation is wrapped in a bar loop over
                    ' sStartRec to sEndRec.
                    If bInForLoop = True Then
                        oCode.Add(New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall))
                    Else
                        'Create a statement to evaluate this function call.
                        oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementAssignment(New CExprVariableReference(sVarName), oFuncCall)))
                    End If
                    oExpr = New CExprVariableReference(sVarName)
                    bFound = True
                End If
            End If
        End If
        ' Statements added to oCode without a line take the line of the expression being pulled.
        oCode.SetUnassignedLineNumbers(nSourceLineNumber)

        Return bFound
    End Function

#End Region

#Region "1st Parse Functions - Generate Preamble variables"

    Private Shared Sub ProcessDeclarations(ByVal oInfo As CParseInfo, ByRef oStatement As CStatementBase, ByVal colTempVars As SortedList(Of String, TypeDeclInfo))
        Dim asInit As CStatementBase()
        Dim oDeclStatement As CStatementVariableDeclaration
        Dim oPragma As CStatementPragma
        Dim oDefault As CExprBase
        Dim oInfoItem As TypeDeclInfo
        Dim sVarName As String

        If TypeOf oStatement Is CStatementVariableDeclaration Then
            oDeclStatement = DirectCast(oStatement, CStatementVariableDeclaration)
            sVarName = oDeclStatement.VariableName
            ' Any name already in colVars, including whatever SetDefaultVariables placed there,
            ' counts as a redeclaration.
            If oInfo.colVars.ContainsKey(sVarName) = True Then
                SetStatus(oInfo, oStatement.SourceLineNumber, "Variable '" & sVarName & "' is already declared.")
                Return
            End If

            If colTempVars.ContainsKey(sVarName) = False Then
                SetStatus(oInfo, oStatement.SourceLineNumber, "Unable to determine the type of variable '" & sVarName & "'.")
                Return
            End If

            oInfoItem = colTempVars.Item(sVarName)
            ' Constants are registered as determined and emitted unchanged.
            If oDeclStatement.IsConstant = True Then
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oInfoItem.oType))
                oInfo.oDeclarations.Add(oDeclStatement)
            ElseIf oDeclStatement.IsBeingInitialized = True Then
                ' bReassign carries over from the inference pass, so later code knows the variable
                ' is assigned more than once.
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, oInfoItem.bReassign, False, oInfoItem.oType))
                ' An initialised array gets its declaration plus a bar loop that writes the value
                ' returned by MakeArrayType into each slot from sStartRec to sEndRec.
                If oInfoItem.oType.IsArray = True Then
                    oDefault = oDeclStatement.MakeArrayType("NumRec-1")
                    oInfo.oDeclarations.Add(oDeclStatement)
                    oInfo.oDeclarations.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")), oDefault)))
                Else
                    oInfo.oDeclarations.Add(oDeclStatement)
                End If
            Else
                ' Declarations without an initialiser start undetermined; bNeverAssigned from
                ' inference lets IsDetermined treat a variable that is never assigned as a settled
                ' value.
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, False, oInfoItem.bReassign, oInfoItem.bNeverAssigned, oInfoItem.oType))
                If oInfoItem.oType.IsArray = True Then
                    oDefault = oDeclStatement.MakeArrayType("NumRec-1")
                End If
                oInfo.oDeclarations.Add(oDeclStatement)
            End If

            ' The declaration now lives in oDeclarations, so its source slot is emptied;
            ' RemoveEmpty in Baronize drops it.
            oStatement = New CStatementEmpty()

        ElseIf TypeOf oStatement Is CStatementPragma Then
            ' ==== Create a variable for the parameter.
            oPragma = DirectCast(oStatement, CStatementPragma)
            If oPragma.PragmaType = CStatementPragma.enuPragmaType.enuParam Then
                sVarName = oPragma.Pragma
                If oInfo.colVars.ContainsKey(sVarName) = True Then
                    SetStatus(oInfo, oStatement.SourceLineNumber, "Variable '" & sVarName & "' is already declared.")
                    Return
                End If

                If colTempVars.ContainsKey(sVarName) = False Then
                    SetStatus(oInfo, oStatement.SourceLineNumber, "Unable to determine the type of variable '" & sVarName & "'.")
                    Return
                End If

                oInfoItem = colTempVars.Item(sVarName)
                ' The flag keeps parameter arrays out of the prior-bar copying done by
                ' AddPriorBarAssignments and IsPlainSelfReferer.
                oInfoItem.bParam = True
                oInfo.colVars.Add(sVarName, oInfoItem)
                If oInfoItem.oType.IsArray = True Then
                    oDefault = New CExprLiteral("afParam(" & oPragma.ParamIndex & ")")
                    oInfo.oDeclarations.Add(New CStatementVariableDeclaration(sVarName, oInfoItem.oType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))
                    oInfo.oDeclarations.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")), oDefault)))
                Else
                    oInfo.oDeclarations.Add(oPragma)
                End If
                oStatement = New CStatementEmpty()
            End If
        End If


        'recurse through all of our statements and expressions
        asInit = oStatement.TopStatements
        For i As Integer = 0 To asInit.Length - 1
            ProcessDeclarations(oInfo, asInit(i), colTempVars)
        Next
        ' Writing the array back stores the children that were replaced by empty statements.
        oStatement.TopStatements = asInit
    End Sub

#End Region

#Region "2nd Parse - Variable Type and Structure Detection"

    ''' <summary>
    ''' Infers which variables must be arrays by walking the given statements until a whole pass
    ''' makes no change. Each pass resets the assignment flags and records declared variables and
    ''' parameters. It marks assigned variables, sets bReassign when a second assignment has a
    ''' determined right side, and turns a scalar into an array when it is assigned an array or
    ''' Bar-dependent value or used with a bar offset. Such promotions can make other right sides
    ''' array-valued, which is why passes repeat. A use before declaration is reported through
    ''' SetStatus and ends the inference.
    ''' </summary>
    Private Shared Sub DetermineVariableType(ByVal oInfo As CParseInfo, ByVal aoStatements As CStatementBase(), ByVal oReturnType As Type, ByVal colTempVars As SortedList(Of String, TypeDeclInfo))
        Dim nNumExprs As Integer
        Dim oDeclarationStatement As CStatementVariableDeclaration
        Dim oPragma As CStatementPragma
        Dim oInfoItem As TypeDeclInfo
        Dim oExpr As CExprBase
        Dim sVarName As String
        Dim bChanges As Boolean

        'Set all variables to their default type.
        SetDefaultVariables(colTempVars, oReturnType)

        'Iteratively determine variable types and consistency
        Do
            bChanges = False

            'Reinit variable list
            For i As Integer = 0 To colTempVars.Count - 1
                ' Flags are rebuilt from scratch on each pass, so bDetermined and bReassign
                ' reflect a single walk; the types found so far are kept.
                oInfoItem = colTempVars(colTempVars.Keys(i))
                oInfoItem.bDetermined = False
                oInfoItem.bReassign = False
                oInfoItem.bNeverAssigned = True
                colTempVars(colTempVars.Keys(i)) = oInfoItem
            Next
            SetDefaultVariables(colTempVars, oReturnType)

            nNumExprs = aoStatements.Length - 1
            For nPass As Integer = 0 To nNumExprs
                If TypeOf aoStatements(nPass) Is CStatementVariableDeclaration Then
                    oDeclarationStatement = DirectCast(aoStatements(nPass), CStatementVariableDeclaration)
                    sVarName = oDeclarationStatement.VariableName
                    ' The first declaration of a name wins, and its declared type is the starting
                    ' point for any array promotion.
                    If colTempVars.ContainsKey(sVarName) = False Then
                        colTempVars.Add(sVarName, New TypeDeclInfo(sVarName, False, False, True, oDeclarationStatement.VariableType))
                        bChanges = True
                    End If
                ElseIf TypeOf aoStatements(nPass) Is CStatementPragma Then
                    oPragma = DirectCast(aoStatements(nPass), CStatementPragma)
                    If oPragma.PragmaType = CStatementPragma.enuPragmaType.enuParam Then
                        sVarName = oPragma.Pragma
                        If colTempVars.ContainsKey(sVarName) = False Then
                            ' A parameter not yet known is recorded as a determined Single.
                            colTempVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, GetType(Single)))
                            bChanges = True
                        End If
                    End If
                ElseIf TypeOf aoStatements(nPass) Is CStatementAssignment Then
                    'See if this is an assignment, because we can enver have an assignment on a bar for-loop,
                    oExpr = DirectCast(aoStatements(nPass), CStatementAssignment).RightExpression
                    If TypeOf DirectCast(aoStatements(nPass), CStatementAssignment).LeftExpression Is CExprVariableReference = True Then
                        sVarName = DirectCast(DirectCast(aoStatements(nPass), CStatementAssignment).LeftExpression, CExprVariableReference).VariableName
                        If colTempVars.ContainsKey(sVarName) = False Then
                            ' Assignments are checked against the list built so far, so a variable
                            ' must be declared by an earlier statement in this list.
                            SetStatus(oInfo, aoStatements(nPass).SourceLineNumber, "Use of variable '" & sVarName & "' prior to declaration.")
                            Return
                        End If
                        oInfoItem = colTempVars(sVarName)
                        oInfoItem.bNeverAssigned = False

                        'Determine if we need to reassign the variable.
                        If IsDetermined(oInfo, oExpr, sVarName) = True Then
                            If oInfoItem.bDetermined = True Then oInfoItem.bReassign = True
                            oInfoItem.bDetermined = True
                        End If

                        'Determine if it is a array type
                        oInfo.SetVariables(colTempVars)
                        If colTempVars(sVarName).oType.IsArray = False Then
                            If IsArrayExpression(oInfo, oExpr) = True OrElse ContainsBarReference(oExpr) Then
                                bChanges = True
                                ' MakeArrayType turns Single into Single(), and the change forces
                                ' another pass. Example: with b = a + 1 before a = Close, the
                                ' first pass makes only a an array, and b becomes one in the next
                                ' pass.
                                oInfoItem.oType = oInfoItem.oType.MakeArrayType
                            End If
                        End If

                        'record changes to the variable
                        colTempVars.Remove(sVarName)
                        colTempVars.Add(sVarName, oInfoItem)

                    End If

                ElseIf TypeOf aoStatements(nPass) Is CStatementForLoop Then
                    'We always set the for-loop variable to be a numeric value.
                    sVarName = DirectCast(aoStatements(nPass), CStatementForLoop).LoopVariable
                    ' A For loop variable must be declared; it is marked as assigned, and its type
                    ' is left as it is.
                    If colTempVars.ContainsKey(sVarName) = False Then
                        SetStatus(oInfo, aoStatements(nPass).SourceLineNumber, "Use of variable '" & sVarName & "' prior to declaration.")
                        Return
                    End If
                    oInfoItem = colTempVars(sVarName)
                    oInfoItem.bNeverAssigned = False
                    colTempVars.Remove(sVarName)
                    colTempVars.Add(sVarName, oInfoItem)
                End If

                'Determine if we have a variable being used in a bar offset, we must change it to an array.
                oInfo.SetVariables(colTempVars)
                ' A bar offset anywhere in this statement's top expressions, such as x[1], turns x
                ' into an array.
                If DetermineVariableTypeByBarOffset(oInfo, aoStatements(nPass).TopExpressions, aoStatements(nPass).SourceLineNumber) = True Then
                    bChanges = True
                End If
            Next

        Loop While bChanges = True

        ' Resets oInfo's variable list to a new empty case-insensitive list on normal completion;
        ' AddPreamble and ProcessDeclarations fill it again.
        oInfo.SetVariables(New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase))

    End Sub

    ''' <summary>
    ''' Walks the expressions and turns into an array each variable that appears as the left operand
    ''' of a bar offset operator, such as v in v[2]; returns True if any type changed. An undeclared
    ''' variable there is reported through SetStatus, and that branch returns False.
    ''' </summary>
    Private Shared Function DetermineVariableTypeByBarOffset(ByVal oInfo As CParseInfo, ByVal aoExpr As CExprBase(), ByVal nSourceLineNumber As Integer) As Boolean
        Dim oOperator As CExprOperator
        Dim oInfoItem As TypeDeclInfo
        Dim sVarName As String
        Dim bChanges As Boolean

        'Determine if we have a variable being referenced with a bar offset
        'if so, then change it to an array reference.
        bChanges = False
        For i As Integer = 0 To aoExpr.Length - 1
            If TypeOf aoExpr(i) Is CExprOperator Then
                oOperator = DirectCast(aoExpr(i), CExprOperator)
                If oOperator.Operand = CExprOperator.enuOperator.enuBarOffset Then
                    If TypeOf oOperator.LeftExpression Is CExprVariableReference Then
                        sVarName = DirectCast(oOperator.LeftExpression, CExprVariableReference).VariableName
                        If oInfo.colVars.ContainsKey(sVarName) = False Then
                            SetStatus(oInfo, nSourceLineNumber, "Use of variable '" & sVarName & "' prior to declaration.")
                            Return False
                        End If
                        oInfoItem = oInfo.colVars(sVarName)
                        If oInfoItem.oType.IsArray = False Then
                            bChanges = True
                            oInfoItem.oType = oInfoItem.oType.MakeArrayType
                            oInfo.colVars.Remove(sVarName)
                            oInfo.colVars.Add(sVarName, oInfoItem)
                        End If
                    End If
                End If
            End If
            ' Recursion covers the operands of offset operators too, so nested offsets such as
            ' a[b[1]] are found.
            If DetermineVariableTypeByBarOffset(oInfo, aoExpr(i).TopExpressions, nSourceLineNumber) = True Then
                bChanges = True
            End If
        Next
        Return bChanges

    End Function

#End Region

#Region "2nd Parse Functions - Validate correct number of arguments to functions"

    ''' <summary>
    ''' Scans oVBA.Expressions for function calls and reports the first one whose name resolves but
    ''' whose argument count is rejected; every other lookup result, unknown names included, passes
    ''' silently.
    ''' </summary>
    Private Shared Sub ValidateFunctionCalls(ByVal oInfo As CParseInfo, ByVal oVBA As CStatements)
        Dim aoExpr As CExprBase()
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgTypes As Type()
        Dim oReturnType As Type
        Dim bFound As Boolean

        'Parse all expressions in the code looking for functions
        aoExpr = oVBA.Expressions
        For i As Integer = 0 To aoExpr.Length - 1
            If TypeOf aoExpr(i) Is CExprFunctionCall = True Then
                oFuncCall = DirectCast(aoExpr(i), CExprFunctionCall)
                If GetArgTypeEx(oInfo, oFuncCall, aoArgTypes, oReturnType, bFound) = False Then
                    'If function not found, then it is an error.
                    If bFound = True Then
                        SetStatus(oInfo, oFuncCall.SourceLineNumber, "Invalid number of arguments to '" & oFuncCall.FunctionName & "()'.")
                        Return
                    End If
                End If
            End If
        Next

    End Sub

#End Region

#Region "2nd Parse - Determine if the statement has to be a for loop"

    ''' <summary>
    ''' Decides whether an assignment must run per bar and, if so, returns it converted and wrapped
    ''' in a bar loop; otherwise it returns the assignment unchanged. A loop is needed when the
    ''' right side contains an operator, when an array target gets a non-array value or a variable
    ''' of another type, when a scalar target gets an array value, or when the target refers to
    ''' itself plainly. A variable target is also marked determined (reassigned if it already was),
    ''' and its guard is merged with the right side's.
    ''' </summary>
    Private Shared Function ProcessAssignment(ByVal oInfo As CParseInfo, ByVal oAssignment As CStatementAssignment, ByVal bSelfReferer As Boolean) As CStatementBase
        Dim oInfoItem As TypeDeclInfo
        Dim oStatement As CStatementBase
        Dim aoExpr As CExprBase()
        Dim oOffset As CExprBase
        Dim oTypeLeft As Type
        Dim oTypeRight As Type
        Dim sVarName As String = ""
        Dim bAddLoop As Boolean = False

        If TypeOf oAssignment.LeftExpression Is CExprVariableReference = True Then
            'If we have a straight assign to a variable, mark the variable as determined
            sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName
            ' The target must already be in colVars, placed there by ProcessDeclarations or by the
            ' code that created a temporary.
            oInfoItem = oInfo.colVars(sVarName)
            If oInfoItem.bDetermined = True Then
                oInfoItem.bReassign = True
            End If

            oInfoItem.bDetermined = True
            ' Merging keeps the guards of the right sides assigned to this variable, joined with
            ' AndAlso when they differ.
            oInfoItem.oBarOffsetExpr = GetVarBarOffset(oInfoItem.oBarOffsetExpr, DetermineBarOffsetExpr(oInfo, oAssignment.RightExpression, True))
            oInfo.colVars.Remove(sVarName)
            oInfo.colVars.Add(sVarName, oInfoItem)
        Else
            sVarName = Nothing
        End If


        ' Add the statement to the bar expression if the right expression contains an operator
        '   (which in turn could be an array reference)
        bAddLoop = IsOperatorExpression(oAssignment.RightExpression)

        ' Add the statement to the bar if the left expression is an array, and right expression isn't
        If IsArrayExpression(oInfo, oAssignment.LeftExpression) = True Then
            ' For an array target, assigning a non-array value needs a loop so that each slot is
            ' written.
            bAddLoop = bAddLoop Or IsArrayExpression(oInfo, oAssignment.RightExpression) = False

            If TypeOf oAssignment.LeftExpression Is CExprVariableReference AndAlso _
                TypeOf oAssignment.RightExpression Is CExprVariableReference Then
                oTypeLeft = oInfo.colVars(DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName).oType
                oTypeRight = oInfo.colVars(DirectCast(oAssignment.RightExpression, CExprVariableReference).VariableName).oType
                ' Type objects are compared by reference, so Single() against Single differ and
                ' force a loop.
                bAddLoop = bAddLoop Or oTypeLeft IsNot oTypeRight
            End If

        End If

        ' Add the statement to the bar if the right expression is an array, and left expression isn't
        If IsArrayExpression(oInfo, oAssignment.LeftExpression) = False And IsArrayExpression(oInfo, oAssignment.RightExpression) = True Then
            ' A scalar target fed an array value is evaluated per bar as well.
            bAddLoop = True
        End If

        ' Add the bar loop if the assignment is of the form: a = a + x.
        If bSelfReferer = True Then bAddLoop = True

        ' If need to add the loop, then do the manipulation necessary to make it happen.
        If bAddLoop = True Then
            ' Pull simple expressions.
            If UsesVariable(oAssignment.RightExpression, sVarName) = False Then
                ' When the right side does not read the target, its simple subexpressions become
                ' temporaries in oParsed before conversion; a self-referencing right side is kept
                ' whole, so the target's own value is read in place.
                aoExpr = oAssignment.RightExpression.TopExpressions
                For j As Integer = 0 To aoExpr.Length - 1
                    PullSimpleExpressions(oInfo, oInfo.oParsed, False, aoExpr(j), False)
                Next
                oAssignment.RightExpression.TopExpressions = aoExpr
            End If

            ' Convert the statement to a bar expression.
            oOffset = DetermineBarOffsetExpr(oInfo, oAssignment.RightExpression, True)
            ConvertToBarExpression(oInfo, DirectCast(oAssignment, CStatementBase), oInfo.oParsed, True, True, True, False)
            If oOffset IsNot Nothing Then
                oStatement = New CStatementIf(oOffset, oAssignment)
            Else
                oStatement = oAssignment
            End If

            ' For a = a + x with a as an array, the body first copies a[Bar - 1] into a[Bar] when
            ' Bar > 0, so a accumulates across bars. Over bars 0, 1, 2, with a starting at zero
            ' and x equal to 2, a becomes 2, 4, 6.
            If bSelfReferer = True Then
                oStatement = AddPriorBarAssignment(sVarName, oStatement)
            End If
            ' Add the for loop around the expression
            Return New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement)
        End If

        ' No loop is needed, so the assignment is returned as it is for the caller to place.
        Return oAssignment

    End Function

    ''' <summary>
    ''' Puts one x = x[1] statement at the head of the loop body for each array variable assigned at
    ''' its top level, leaving out parameters and the return variable, so each bar starts from the
    ''' previous bar's value. A variable assigned several times appears once, because the
    ''' case-insensitive list is keyed by name. ConvertToBarExpression later turns x[1] into an
    ''' index at Bar - 1 under a guard requiring Bar - 1 &gt;= 0.
    ''' </summary>
    Private Shared Function AddPriorBarAssignments(ByVal oInfo As CParseInfo, ByVal oVBA As CStatements) As CStatements
        Dim oNew As CStatements
        Dim oStatement As CStatementBase
        Dim oExclude As New SortedList(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        Dim oInfoItem As TypeDeclInfo
        Dim sVarName As String
        Dim aoStatements() As CStatementBase

        oNew = New CStatements()

        ' Get a list of CStatementAssignment that are assigning array values to variables.  
        'This will find all variables which need to be prefetched at the correct offset.
        aoStatements = oVBA.Statements
        For i As Integer = 0 To aoStatements.Length - 1
            If TypeOf aoStatements(i) Is CStatementAssignment = True Then
                With CType(aoStatements(i), CStatementAssignment)
                    If TypeOf .LeftExpression Is CExprVariableReference = True Then
                        sVarName = CType(.LeftExpression, CExprVariableReference).VariableName
                        ' The return variable is left out of the copy.
                        If StrComp(sVarName, GetReturnVarName(oInfo.oReturnType), CompareMethod.Text) <> 0 Then
                            oInfoItem = oInfo.colVars(sVarName)
                            If oInfoItem.oType.IsArray = True AndAlso oInfoItem.bParam = False Then
                                oExclude(sVarName) = sVarName
                            End If
                        End If
                    End If
                End With
            End If
        Next

        ' Create statement varname = varname [1]
        For Each sVarName In oExclude.Values()
            oStatement = New CStatementAssignment(New CExprVariableReference(sVarName), New CExprOperator(New CExprVariableReference(sVarName), CExprOperator.enuOperator.enuBarOffset, New CExprLiteral("1")))
            oStatement.Comment = "' Assign prior value to the current bar"
            oNew.Add(oStatement)
        Next

        ' Without any such variable the original block is returned as it is, not inside a wrapper.
        If oNew.Count > 0 Then
            oNew.Add(New CStatementLiteral(""))
            oNew.Add(oVBA)
            Return oNew
        End If

        Return oVBA

    End Function

    ''' <summary>
    ''' Returns a block that copies sVarName[Bar - 1] into sVarName[Bar] when bar &gt; 0 and then
    ''' runs oStatement, so a self-referencing update starts from the previous bar's value. At bar 0
    ''' there is no earlier slot, so the copy is skipped.
    ''' </summary>
    Private Shared Function AddPriorBarAssignment(ByVal sVarName As String, ByVal oStatement As CStatementBase) As CStatements
        Dim oNew As New CStatements
        Dim oNewStatement As CStatementBase

        ' Create statement if bar > 0 varname[bar] = varname[bar-1]
        oNewStatement = New CStatementIf(New CExprOperator(New CExprVariableReference("bar"), CExprOperator.enuOperator.enuLarger, New CExprLiteral("0")), _
                New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")), _
                New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprOperator(New CExprVariableReference("Bar"), CExprOperator.enuOperator.enuSubstract, New CExprLiteral("1")))))
        oNewStatement.Comment = "' Assign prior value to the current bar"

        oNew.Add(oNewStatement)
        oNew.Add(oStatement)

        Return oNew

    End Function

#End Region

#Region "2nd - Check Arguments"

    ' Verify the type of function calls, and change them to bar expressions.
    Private Shared Function CheckArguments(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByRef oStatement As CStatementBase, _
                ByVal oExpectedType As Type, ByVal bInForLoop As Boolean, ByVal bRecurseStatements As Boolean) As Boolean
        ' A statement can be replaced by a block or a loop, so it goes through a CExprBase
        ' variable and is cast back for the ByRef caller.
        Dim oTempExpr As CExprBase = oStatement
        Dim bResult As Boolean = CheckArguments(oInfo, oCode, oTempExpr, oExpectedType, bInForLoop, bRecurseStatements)
        oStatement = DirectCast(oTempExpr, CStatementBase)
        Return bResult
    End Function
    ''' <summary>
    ''' Makes expressions match the type expected where they are used, pulling conversions into
    ''' temporaries whose code goes to oCode. Statements pass expected types down: an assignment's
    ''' right side gets the target's type (the function's return type for a call target, Object for
    ''' other targets), If expressions get Boolean, and call statements get none. Call arguments are
    ''' checked against the parameter types from GetArgType, then the call itself goes to
    ''' CheckArgumentsConvert. Returns True only when a self-referencing assignment was replaced by
    ''' a new block or bar loop.
    ''' </summary>
    Private Shared Function CheckArguments(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByRef oExpr As CExprBase, _
                ByVal oExpectedType As Type, ByVal bInForLoop As Boolean, ByVal bRecurseStatements As Boolean) As Boolean
        Dim oStatementAssignment As CStatementAssignment
        Dim oAssignExpr As CExprBase
        Dim oVarExpr As CExprVariableReference
        Dim bSelfReferer As Boolean = False
        Dim oStatements As CStatements
        Dim aoExpr As CExprBase()
        Dim asStatements As CStatementBase()
        Dim oFuncCall As CExprFunctionCall
        Dim oArgTypes As Type() = Nothing
        Dim oReturnType As Type

        If TypeOf oExpr Is CStatementBase Then
            If TypeOf oExpr Is CStatementAssignment Then
                oStatementAssignment = DirectCast(oExpr, CStatementAssignment)
                oAssignExpr = oStatementAssignment.RightExpression
                If TypeOf oStatementAssignment.LeftExpression Is CExprVariableReference Then
                    oVarExpr = DirectCast(oStatementAssignment.LeftExpression, CExprVariableReference)

                    ' Within a loop, or when the right side does not read the target, the right
                    ' side is simply checked against the target's type.
                    If bInForLoop = True Then
                        CheckArguments(oInfo, oCode, oAssignExpr, oInfo.colVars(oVarExpr.VariableName).oType, bInForLoop, bRecurseStatements)
                    Else
                        If UsesVariable(oAssignExpr, oVarExpr.VariableName) = False Then
                            CheckArguments(oInfo, oCode, oAssignExpr, oInfo.colVars(oVarExpr.VariableName).oType, bInForLoop, bRecurseStatements)
                        Else
                            ' A right side that reads its own target collects its generated
                            ' statements in a separate list, so they are kept together with the
                            ' assignment and ahead of it.
                            bSelfReferer = IsPlainSelfReferer(oInfo, oStatementAssignment)
                            oStatements = New CStatements
                            CheckArguments(oInfo, oStatements, oAssignExpr, oInfo.colVars(oVarExpr.VariableName).oType, bInForLoop, bRecurseStatements)
                            ' If nothing was generated, the assignment falls through to the common
                            ' path below.
                            If oStatements.Count() > 0 Then
                                ' For a plain self-reference on an array, the prior-bar copy goes
                                ' in front of the generated statements.
                                If bSelfReferer = True Then oStatements = AddPriorBarAssignment(oVarExpr.VariableName, oStatements)

                                ' When both the target and the right side are arrays, both are
                                ' indexed with Bar so the assignment works slot by slot.
                                If oInfo.colVars(oVarExpr.VariableName).oType.IsArray = True AndAlso IsArrayExpression(oInfo, oAssignExpr) Then
                                    oAssignExpr = New CExprArrayIndexer(oAssignExpr, New CExprVariableReference("Bar"))
                                    oStatementAssignment.LeftExpression = New CExprArrayIndexer(oVarExpr, New CExprVariableReference("Bar"))
                                End If

                                oStatementAssignment.RightExpression = oAssignExpr
                                oStatements.Add(oStatementAssignment)
                                ' Inside a loop the block replaces the statement in place;
                                ' otherwise it gets its own bar loop.
                                If bInForLoop = True Then
                                    oExpr = oStatements
                                Else
                                    oExpr = New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatements)
                                End If
                                Return True
                            End If
                        End If
                    End If
                ElseIf TypeOf oStatementAssignment.LeftExpression Is CExprFunctionCall Then
                    oFuncCall = DirectCast(oStatementAssignment.LeftExpression, CExprFunctionCall)
                    GetArgType(oInfo, oFuncCall, oArgTypes, oReturnType)
                    CheckArguments(oInfo, oCode, oAssignExpr, oReturnType, bInForLoop, bRecurseStatements)
                Else
                    ' Targets other than variables and function calls accept any type.
                    CheckArguments(oInfo, oCode, oAssignExpr, GetType(Object), bInForLoop, bRecurseStatements)
                End If
                oStatementAssignment.RightExpression = oAssignExpr

            ElseIf TypeOf oExpr Is CStatementIf Then
                ' Each top expression of an If is checked as Boolean.
                aoExpr = oExpr.TopExpressions
                For i As Integer = 0 To aoExpr.Length - 1
                    CheckArguments(oInfo, oCode, aoExpr(i), GetType(Boolean), bInForLoop, bRecurseStatements)
                Next
                oExpr.TopExpressions = aoExpr
            ElseIf TypeOf oExpr Is CStatementCall Then
                ' A call statement imposes no type on its call expression, but the call's
                ' arguments are still checked against their parameters.
                CheckArguments(oInfo, oCode, DirectCast(oExpr, CStatementCall).TopExpressions(0), Nothing, bInForLoop, bRecurseStatements)
            ElseIf TypeOf oExpr Is CStatementReturn Then
                CheckArguments(oInfo, oCode, DirectCast(oExpr, CStatementCall).TopExpressions(0), oInfo.oReturnType, bInForLoop, bRecurseStatements)
            End If

            'Recurse all of the inner statements.
            If bRecurseStatements = True Then
                ' Each child gets its own list; generated statements are placed in front of the
                ' child by replacing it with a block that ends in the child.
                asStatements = DirectCast(oExpr, CStatementBase).TopStatements
                For i As Integer = 0 To asStatements.Length - 1
                    oStatements = New CStatements()
                    CheckArguments(oInfo, oStatements, (asStatements(i)), Nothing, bInForLoop, bRecurseStatements)
                    If oStatements.Count() > 0 Then
                        oStatements.Add(asStatements(i))
                        asStatements(i) = oStatements
                    End If
                Next
                DirectCast(oExpr, CStatementBase).TopStatements = asStatements
            End If

            ' Apart from the self-reference branch above, statements never report a replacement.
            Return False
        End If

        If TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = CType(oExpr, CExprFunctionCall)
            GetArgType(oInfo, oFuncCall, oArgTypes, oReturnType)

            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                ' Arguments are checked against their parameter types without descending into
                ' statements; oArgTypes holds one entry per parameter, as filled by GetArgTypeEx.
                CheckArguments(oInfo, oCode, aoExpr(i), oArgTypes(i), bInForLoop, False)
            Next
            oExpr.TopExpressions = aoExpr
        End If

        ' ==== Determine what type it should be.
        ' ==== Rewrite expression.
        CheckArgumentsConvert(oInfo, oCode, oExpr, bInForLoop, False, oExpectedType)
        Return False
    End Function

    ''' <summary>
    ''' Rewrites an expression whose inferred type does not fit the expected type. An array variable
    ''' passed where a scalar is expected becomes v[Bar]. An array-valued operator, or any mismatch
    ''' against an expected array type, is evaluated into a new temporary sized NumRec-1 whose
    ''' assignment goes to oCode, and the expression is replaced by that temporary, indexed with
    ''' [Bar] when a scalar was expected. With no expected type nothing changes.
    ''' </summary>
    Private Shared Sub CheckArgumentsConvert(ByVal oInfo As CParseInfo, ByVal oCode As CStatements, ByRef oExpr As CExprBase, ByVal bInForLoop As Boolean, ByVal bAddIfExpr As Boolean, _
            ByVal oExpectedType As Type)
        Dim oStatement As CStatementBase
        Dim oTypeInfo As Type
        Dim oOffset As CExprOperator
        Dim oLeftExpr As CExprBase
        Dim oRightExpr As CExprBase
        Dim aoExpr As CExprBase()
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgTypes As Type()
        Dim bNewVar As Boolean = False
        Dim sVarName As String

        If oExpectedType Is Nothing = True Then
            Return
        End If

        ' The inferred type is taken once, before any pulling below replaces the expression.
        oTypeInfo = DetermineReturnType(oInfo, oExpr)

        ' An operator over arrays always gets a temporary, even when the expected type would
        ' accept it.
        If TypeOf oExpr Is CExprOperator = True AndAlso IsArrayExpression(oInfo, oExpr) = True Then
            bNewVar = True
        ElseIf oExpectedType.IsArray = True Then
            'If the argument type and types match, then we don't have to convert anything
            ' for instance, array(float) = array(float)
            If oExpectedType Is oTypeInfo Then Return
            bNewVar = True
        ElseIf oTypeInfo.IsArray = True AndAlso TypeOf oExpr Is CExprVariableReference AndAlso oTypeInfo.IsArray = True AndAlso Not oExpectedType.IsArray Then
            ' change the type from array(float) to float without resaving, and include the indexer a[bar]
            oExpr = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
        End If

        ' Convert the argument from a array reference to a new variable reference and set of statements.
        '  for instance (array(float) = float), calculate the exrr(float) value, and then array(float) = newvar(float)
        If bNewVar = True Then
            Dim oNewType As Type
            ' Calls and operators are flattened first: nested calls and simple subexpressions
            ' become temporaries, and their arguments are checked in loop mode, so those
            ' conversions are added without loops of their own.
            If TypeOf oExpr Is CExprFunctionCall OrElse TypeOf oExpr Is CExprOperator Then

                'Parse expression for any function calls, and change numeric array members to bar expressions.
                PullFunctionCalls(oInfo, oCode, oExpr, bInForLoop)

                'Parse any expression to make sure that all function arguments are passed as singular references.
                PullSimpleExpressions(oInfo, oCode, False, oExpr, bInForLoop)

                'Make sure all of the arguments have been validated.
                aoExpr = oExpr.TopExpressions
                ' Call arguments are checked against their parameter types; operator operands are
                ' checked against Object, which is not an array.
                If TypeOf oExpr Is CExprFunctionCall Then
                    oFuncCall = DirectCast(oExpr, CExprFunctionCall)
                    GetArgType(oInfo, oFuncCall, aoArgTypes, Nothing)
                    For i As Integer = 0 To aoExpr.Length - 1
                        CheckArguments(oInfo, oCode, aoExpr(i), aoArgTypes(i), True, False)
                    Next
                Else
                    For i As Integer = 0 To aoExpr.Length - 1
                        CheckArguments(oInfo, oCode, aoExpr(i), GetType(Object), True, False)
                    Next
                End If
                oExpr.TopExpressions = aoExpr
            End If

            ' Continue only if we don't have a variable that is already the correct data type
            If TypeOf oExpr Is CExprVariableReference = False OrElse oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType IsNot oExpectedType Then

                'Determie if we need to convert to an expression or not.
                oNewType = oExpectedType
                ' An array value keeps its array shape even where a scalar was expected: with
                ' Single expected and Single() inferred, the temporary is Single() and is read
                ' back as t[Bar].
                If oTypeInfo.IsArray And oNewType.IsArray = False Then oNewType = oNewType.MakeArrayType()

                If TypeOf oExpr Is CExprFunctionCall Then
                    ' Temporaries for calls are named after the function and others after Expr;
                    ' UniqueName adds a numeric suffix to either.
                    sVarName = UniqueName(oInfo, HungarianPrefix(oNewType) & DirectCast(oExpr, CExprFunctionCall).FunctionName)
                Else
                    'Convert to "Expr" variable
                    sVarName = UniqueName(oInfo, HungarianPrefix(oNewType) & "Expr")
                End If

                ' Create the variable declaration to the preamble
                oOffset = DetermineBarOffsetExpr(oInfo, oExpr, True)
                ' Temporaries made here are declared with the NumRec-1 bound, whether or not their
                ' type is an array.
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oNewType, oOffset))
                oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oNewType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))

                ' An array temporary is written per slot as t[Bar]; a scalar one is assigned
                ' directly.
                If oNewType.IsArray = True Then
                    oLeftExpr = New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar"))
                Else
                    oLeftExpr = New CExprVariableReference(sVarName)
                End If

                ' Create arbitrary expression
                If oTypeInfo.IsArray = True Then
                    If TypeOf oExpr Is CExprOperator Then
                        'If the expression is an operator (negate, addition, etc), then turn it into a bar-expression
                        ConvertToBarExpression(oInfo, oExpr, oCode, bInForLoop, True, True, bAddIfExpr)
                        oRightExpr = oExpr
                    Else
                        'If the expression is a variable, then turn it into a bar-expression
                        oRightExpr = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
                    End If
                Else
                    'Common expression
                    oRightExpr = oExpr
                End If

                ' ==== Create the new statement
                oStatement = New CStatementAssignment(oLeftExpr, oRightExpr)
                ' The guard built from the expression's bar offsets wraps the assignment, so bars
                ' whose offsets fall before the first record are skipped.
                If oOffset Is Nothing = False Then oStatement = New CStatementIf(oOffset, oStatement)

                ' Code bound for oParsed runs before the main loop, so it gets its own bar loop;
                ' other lists are placed by their caller.
                If oCode Is oInfo.oParsed Then
                    oCode.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, oStatement))
                Else
                    oCode.Add(oStatement)
                End If

                ' When the temporary had to become an array for a scalar slot, the slot reads
                ' t[Bar]; otherwise it reads the plain reference.
                If oNewType.IsArray = True And oExpectedType.IsArray = False Then
                    oExpr = New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar"))
                Else
                    oExpr = New CExprVariableReference(sVarName)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Infers an expression's type from its shape: a call's declared return type, a variable's
    ''' registered type, Single for numeric literals, an operator's result by kind, and the element
    ''' type for an indexer. An operator that is an array expression gets an array type, so Close +
    ''' 1 is Single(). Close[1], as a bar offset, also ends as Single(): the element type Single is
    ''' made an array again because the offset counts as array-valued when its operand is.
    ''' </summary>
    Private Shared Function DetermineReturnType(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase) As Type
        Dim oFuncCall As CExprFunctionCall
        Dim oOperator As CExprOperator
        Dim aoArgTypes As Type()
        Dim oReturnType As Type

        If TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            GetArgType(oInfo, oFuncCall, aoArgTypes, oReturnType)
        ElseIf TypeOf oExpr Is CExprVariableReference Then
            ' The variable must be registered in oInfo.colVars.
            oReturnType = oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType
        ElseIf TypeOf oExpr Is CExprLiteral Then
            Dim sLiteral As String
            sLiteral = DirectCast(oExpr, CExprLiteral).LiteralData
            ' Numeric literals are Single; other literal text is offered to delIsNETConstant,
            ' which can set the type through its ByRef argument, and the fallback is Object.
            If CTokenize.IsNumber(sLiteral) = True Then
                oReturnType = GetType(Single)
            ElseIf oInfo.delIsNETConstant Is Nothing = False AndAlso oInfo.delIsNETConstant(sLiteral, oReturnType) = True Then
                ' Nothing to do
            Else
                oReturnType = GetType(Object)
            End If
        ElseIf TypeOf oExpr Is CExprOperator Then
            oOperator = DirectCast(oExpr, CExprOperator)
            If oOperator.IsBooleanMath = True Then
                oReturnType = GetType(Boolean)
            ElseIf oOperator.IsNumericMath = True Then
                oReturnType = GetType(Single)
            ElseIf oOperator.Operand = CExprOperator.enuOperator.enuConcatenate Then
                oReturnType = GetType(String)
            ElseIf oOperator.Operand = CExprOperator.enuOperator.enuBarOffset Then
                oReturnType = DetermineReturnType(oInfo, oOperator.LeftExpression)
                If oReturnType.IsArray Then oReturnType = oReturnType.GetElementType()
            Else
                oReturnType = GetType(Single)
            End If
            If IsArrayExpression(oInfo, oOperator) = True Then oReturnType = oReturnType.MakeArrayType
        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            ' An indexer's type is the element type of what it indexes, so Close[Bar] gives
            ' Single.
            oReturnType = DetermineReturnType(oInfo, oExpr.TopExpressions(0))
            If oReturnType.IsArray Then oReturnType = oReturnType.GetElementType()

        Else
            oReturnType = GetType(Single)
        End If

        Return oReturnType
    End Function

#End Region

#Region "2nd - Convert to Bar Expression"

    ''' <summary>
    ''' Routes the statement through a CExprBase variable because conversion can replace it, for
    ''' instance with a guard If.
    ''' </summary>
    Private Shared Sub ConvertToBarExpression(ByVal oInfo As CParseInfo, ByRef oStatement As CStatementBase, ByVal oCode As CStatements, ByVal bInForLoop As Boolean, ByVal bRecurseStatements As Boolean, ByVal bConvertFunc As Boolean, ByVal bAddIfExpr As Boolean)
        Dim oTempExpr As CExprBase = oStatement
        ConvertToBarExpression(oInfo, oTempExpr, oCode, bInForLoop, bRecurseStatements, bConvertFunc, bAddIfExpr)
        oStatement = DirectCast(oTempExpr, CStatementBase)
    End Sub
    ''' <summary>
    ''' Rewrites an expression or statement into per-bar form in place. Bar offsets v[n] become
    ''' v[Bar - n], array variables become v[Bar], array-returning calls become f(...)[Bar], and
    ''' call arguments are reshaped to their parameter types. bConvertFunc controls whether this
    ''' node itself turns into an indexer; children are converted with it on, except under a call
    ''' statement. bAddIfExpr wraps a converted statement in a guard If built from its own bar
    ''' offsets, and bRecurseStatements converts nested statements, placing their generated
    ''' statements ahead of them.
    ''' </summary>
    Private Shared Sub ConvertToBarExpression(ByVal oInfo As CParseInfo, ByRef oExpr As CExprBase, ByVal oCode As CStatements, ByVal bInForLoop As Boolean, ByVal bRecurseStatements As Boolean, ByVal bConvertFunc As Boolean, ByVal bAddIfExpr As Boolean)
        Dim asStatements As CStatementBase()
        Dim oStatements As CStatements
        Dim aoExpr As CExprBase()
        Dim oOperator As CExprOperator
        Dim oLeftExpr As CExprBase
        Dim oRightExpr As CExprBase
        Dim oFuncCall As CExprFunctionCall
        Dim oOffset As CExprBase = Nothing
        Dim oAssignment As CStatementAssignment
        Dim aoArgTypes As Type()
        Dim oReturnType As Type

        If oExpr Is Nothing = True Then Return

        'See if we need to add an if expression for this prior to the statement.
        If bAddIfExpr = True Then oOffset = DetermineBarOffsetExpr(oInfo, oExpr, False)

        ' Close[2] with bConvertFunc becomes Close[Bar - 2]; the guard that keeps Bar - 2
        ' non-negative comes from DetermineBarOffsetExpr, not from here.
        If TypeOf oExpr Is CExprOperator AndAlso DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            oOperator = DirectCast(oExpr, CExprOperator)
            oLeftExpr = oOperator.LeftExpression

            ' A compound operand such as High + Low is first pulled into a temporary, so the index
            ' applies to a single array.
            PullSimpleExpressions(oInfo, oCode, False, oLeftExpr, bInForLoop)
            ' bConvertFunc is False here so the operand itself does not become v[Bar]; the offset
            ' supplies the index.
            ConvertToBarExpression(oInfo, oLeftExpr, oCode, bInForLoop, False, False, False)

            oOperator.LeftExpression = oLeftExpr

            ' Change array[barexpr] or array[x[bar]]
            oRightExpr = oOperator.RightExpression
            ' Don't convert the bar offset (if it isn't just a constant) to a BarExpression.
            If IsArrayExpression(oInfo, oRightExpr) = True Then ConvertToBarExpression(oInfo, oRightExpr, oCode, bInForLoop, True, True, False)
            If bConvertFunc = True Then oExpr = New CExprArrayIndexer(oOperator.LeftExpression, New CExprOperator(New CExprVariableReference("Bar"), CExprOperator.enuOperator.enuSubstract, oRightExpr))

        ElseIf TypeOf oExpr Is CExprVariableReference Then
            ' Change variable to variable[bar]
            If oInfo.colVars(DirectCast(oExpr, CExprVariableReference).VariableName).oType.IsArray = True Then
                If bConvertFunc = True Then oExpr = New CExprArrayIndexer(oExpr, New CExprVariableReference("Bar"))
            End If

        ElseIf TypeOf oExpr Is CExprFunctionCall Then
            oFuncCall = DirectCast(oExpr, CExprFunctionCall)
            GetArgType(oInfo, oFuncCall, aoArgTypes, oReturnType)

            'If an expression is a function, make sure we convert individual function arguments to variables.
            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                ' An array value passed to a scalar parameter is converted and, if it is still an
                ' array, indexed with [Bar]: f(Close) with a scalar parameter becomes
                ' f(Close[Bar]).
                If IsArrayExpression(oInfo, aoExpr(i)) = True And aoArgTypes(i).IsArray = False Then
                    ' Change function(array[x]) to functions(variable)
                    ConvertToBarExpression(oInfo, aoExpr(i), oCode, bInForLoop, False, True, False)
                    If IsArrayExpression(oInfo, aoExpr(i)) = True And aoArgTypes(i).IsArray = False Then
                        aoExpr(i) = New CExprArrayIndexer(aoExpr(i), New CExprVariableReference("Bar"))
                    End If
                ElseIf IsArrayExpression(oInfo, aoExpr(i)) = False And aoArgTypes(i).IsArray = True Then
                    ' Change function(variable) to functions(array[x])
                    PullSimpleExpressions(oInfo, oCode, False, aoExpr(i), bInForLoop)
                    ' A scalar value passed to an array parameter is flattened and then turned
                    ' into an array temporary by CheckArgumentsConvert; calls are pulled here from
                    ' the whole argument list, not just this argument.
                    PullFunctionCalls(oInfo, oCode, aoExpr, bInForLoop)
                    CheckArgumentsConvert(oInfo, oCode, aoExpr(i), bInForLoop, True, aoArgTypes(i))
                ElseIf TypeOf aoExpr(i) IsNot CExprLiteral Then
                    ' Other non-literal arguments are type-checked against their parameter.
                    CheckArguments(oInfo, oCode, aoExpr(i), aoArgTypes(i), bInForLoop, False)
                End If
            Next

            oExpr.TopExpressions = aoExpr

            ' oReturnType comes from GetArgType; unknown functions come back as Object, which is
            ' not an array.
            If bConvertFunc = True AndAlso oReturnType.IsArray = True Then
                ' Change the function to an array so that functioncall[bar]
                oExpr = New CExprArrayIndexer(oFuncCall, New CExprVariableReference("Bar"))
            End If

        ElseIf TypeOf oExpr Is CExprArrayIndexer AndAlso DirectCast(oExpr, CExprArrayIndexer).IsBarExpression Then
            ' For an indexer flagged as a bar expression, only the children of its indexed part
            ' are converted, and the indexer itself is left as it is.
            aoExpr = oExpr.TopExpressions(0).TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                ConvertToBarExpression(oInfo, aoExpr(i), oCode, bInForLoop, bRecurseStatements, Not TypeOf oExpr Is CStatementCall, False)
            Next
            oExpr.TopExpressions(0).TopExpressions = aoExpr

        Else
            'Convert all child expressions into bar expressions
            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                ' Children of a call statement are converted with bConvertFunc False, so the call
                ' expression is not wrapped as an indexer.
                ConvertToBarExpression(oInfo, aoExpr(i), oCode, bInForLoop, bRecurseStatements, Not TypeOf oExpr Is CStatementCall, False)
            Next
            oExpr.TopExpressions = aoExpr
        End If

        If TypeOf oExpr Is CStatementBase Then
            If TypeOf oExpr Is CStatementAssignment Then
                'If we have an assignment, don't pull out any array references, because we want to preserve x = pfParam.
                ' to do this, we turn x = pfParam into x = pfParam[bar].  
                oAssignment = DirectCast(oExpr, CStatementAssignment)
                ' An indexer is not array-valued for IsArrayExpression, so only right sides that
                ' are still plain arrays after conversion get [Bar] here.
                If IsArrayExpression(oInfo, oAssignment.RightExpression) = True Then
                    oAssignment.RightExpression = New CExprArrayIndexer(oAssignment.RightExpression, New CExprVariableReference("Bar"))
                End If
            End If

            'Recurse all of the inner statements.
            If bRecurseStatements = True Then
                asStatements = DirectCast(oExpr, CStatementBase).TopStatements
                For i As Integer = 0 To asStatements.Length - 1
                    ' Each child collects its own generated statements, which are put in front of
                    ' it by replacing the child with a block.
                    oStatements = New CStatements()
                    ConvertToBarExpression(oInfo, asStatements(i), oStatements, bInForLoop, bRecurseStatements, True, bAddIfExpr)
                    If oStatements.Count() > 0 Then
                        oStatements.Add(asStatements(i))
                        asStatements(i) = oStatements
                    End If
                Next
                DirectCast(oExpr, CStatementBase).TopStatements = asStatements
            End If

            ' A block gets no guard of its own; the recursion above passes bAddIfExpr to each
            ' child, so the guards sit on the individual statements.
            If oOffset Is Nothing = False AndAlso TypeOf oExpr IsNot CStatements Then
                oExpr = New CStatementIf(oOffset, DirectCast(oExpr, CStatementBase))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reshapes each argument of a call to suit its parameter, putting the generated code in
    ''' oInfo.oParsed. When the function is unknown, or an array-valued argument meets a scalar
    ''' parameter, the argument is converted to bar form and the result becomes True. A scalar
    ''' argument for an array parameter, or a variable whose type differs from the parameter where
    ''' an array is involved, is copied into a new temporary named after the function and replaced
    ''' by it; the copy is made per bar when the parameter is an array.
    ''' </summary>
    Private Shared Function ConvertArgumentsToBarExpression(ByVal oInfo As CParseInfo, ByVal oFunc As CExprFunctionCall, ByVal bAddIfExpr As Boolean) As Boolean
        Dim oArgType As Type()
        Dim oTypeInfo As Type
        Dim aoExpr As CExprBase()
        Dim bFound As Boolean
        Dim bFoundMethod As Boolean
        Dim bChangeVar As Boolean
        Dim sVarName As String

        ' ==== Look at each of the arguments to make sure they are correctly passed properly receptive to the type.
        bFound = False
        bFoundMethod = GetArgType(oInfo, oFunc, oArgType, oTypeInfo)

        aoExpr = oFunc.TopExpressions
        For i As Integer = 0 To oFunc.NumParameters - 1
            ' Determine if the [argument] is an array and the expression is an array or not.
            bChangeVar = (bFoundMethod = False OrElse (oArgType(i).IsArray = False AndAlso IsArrayExpression(oInfo, aoExpr(i)) = True))
            If bChangeVar = True Then
                bFound = True
                ' change the expression to a bar expressions
                ConvertToBarExpression(oInfo, aoExpr(i), oInfo.oParsed, True, True, True, bAddIfExpr)
            End If

            'change the variable to a correct variable type if it needs to be changed.
            bChangeVar = False
            ' Type objects are compared by reference; any difference leads to the test below, but
            ' only an array on either side forces a copy, so Integer against Single does not.
            If TypeOf aoExpr(i) Is CExprVariableReference AndAlso oArgType(i) IsNot oInfo.colVars(DirectCast(aoExpr(i), CExprVariableReference).VariableName).oType Then
                ' Variable types are different, so see if we need to convert them or not.
                If oArgType(i).IsArray = True OrElse oInfo.colVars(DirectCast(aoExpr(i), CExprVariableReference).VariableName).oType.IsArray = True Then
                    'the variable is an array, or the parameter expects an array.  set the flag to change the variable from x to x[bar]
                    bChangeVar = True
                End If
            End If

            If bChangeVar = True OrElse (oArgType(i).IsArray = True AndAlso IsArrayExpression(oInfo, aoExpr(i)) = False) Then
                ' Method expects an type, yet it is being handed a numeric bar expression
                ' Create an expression to gather the type
                ' Create a ljst sf statements for the varible
                ' Replace the numeric expressions with an variable reference
                sVarName = UniqueName(oInfo, HungarianPrefix(oArgType(i)) & oFunc.FunctionName.ToUpper)
                ' The temporary's guard comes from the bar offsets of the whole call, not only
                ' from this argument.
                oInfo.colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oArgType(i), DetermineBarOffsetExpr(oInfo, oFunc, True)))
                If oArgType(i).IsArray = True Then
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oArgType(i), CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))
                    ' For an array parameter the copy is filled slot by slot in a bar loop in
                    ' oParsed; a scalar parameter gets a single assignment there.
                    oInfo.oParsed.Add(New CStatementForLoop("Bar", oInfo.sStartRec, oInfo.sEndRec, New CStatementAssignment(New CExprArrayIndexer(New CExprVariableReference(sVarName), New CExprVariableReference("Bar")), aoExpr(i))))
                Else
                    oInfo.oPreamble.Add(New CStatementVariableDeclaration(sVarName, oArgType(i), CStatementVariableDeclaration.enuAccess.enuDim, Nothing))
                    oInfo.oParsed.Add(New CStatementAssignment(New CExprVariableReference(sVarName), aoExpr(i)))
                End If
                aoExpr(i) = New CExprVariableReference(sVarName)
            End If
        Next

        oFunc.TopExpressions = aoExpr
        Return bFound
    End Function

#End Region

#Region "3rd Parse Functions - Determine the Bar Offset Expression to Preface Assignments"

    ''' <summary>
    ''' Builds one guard condition from the bar offsets in an expression, joining the distinct tests
    ''' with AndAlso in the order they are found. Close[1] + Open[2], for example, gives a test
    ''' requiring Bar - 1 &gt;= 0 joined with one requiring Bar - 2 &gt;= 0. Returns Nothing when
    ''' there is no bar offset, and callers treat that as no guard.
    ''' </summary>
    Private Shared Function DetermineBarOffsetExpr(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase, ByVal bRecurseStatements As Boolean) As CExprOperator
        Dim aoOffsetTest As CExprOperator() = New CExprOperator() {}
        Dim oExpression As CExprOperator = Nothing
        Dim oTest As CExprOperator

        DetermineBarOffsetExpr(oInfo, oExpr, bRecurseStatements, aoOffsetTest)

        ' convert each of the If tests into a condition
        For i As Integer = 0 To aoOffsetTest.Length - 1
            oTest = DirectCast(aoOffsetTest(i).Clone(), CExprOperator)
            If i = 0 Then
                oExpression = oTest
            Else
                oExpression = New CExprOperator(oExpression, CExprOperator.enuOperator.enuANDALSO, oTest)
            End If
        Next

        Return oExpression
    End Function

    ''' <summary>
    ''' Appends a test to aoIfTest when this node is a bar offset, then recurses into the child
    ''' expressions and, with bRecurseStatements, into nested statements. For a non-negative numeric
    ''' literal n the test is Bar - n &gt;= 0, so with n = 3 the guarded code is skipped on bars 0
    ''' to 2, where Bar - 3 would be negative. Any other offset m must also satisfy m &gt;= 0.
    ''' </summary>
    Private Shared Sub DetermineBarOffsetExpr(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase, ByVal bRecurseStatements As Boolean, ByRef aoIfTest As CExprOperator())
        Dim asStatements As CStatementBase()
        Dim oOffsetTest As CExprOperator = Nothing
        Dim oOperator As CExprOperator
        Dim oOffsetExpr As CExprBase
        Dim aoExpr As CExprBase()
        Dim bAdd As Boolean

        bAdd = True

        ' Create if-test for a bar offset because we want to change array[x] to array[x-1]
        If TypeOf oExpr Is CExprOperator Then
            oOperator = DirectCast(oExpr, CExprOperator)
            If oOperator.Operand = CExprOperator.enuOperator.enuBarOffset Then
                ' Leave the offset expressions as they are because 'm' may not be reducible to a constant
                If IsArrayExpression(oInfo, oOperator.RightExpression) = True Then
                    ' An array-valued offset is converted to bar form, with its code placed in
                    ' oParsed, so the test reads its value at the current bar.
                    oOffsetExpr = oOperator.RightExpression
                    ConvertToBarExpression(oInfo, oOffsetExpr, oInfo.oParsed, False, True, True, False)
                Else
                    oOffsetExpr = oOperator.RightExpression
                End If

                If TypeOf oOffsetExpr Is CExprLiteral AndAlso IsNumeric(oOffsetExpr.GenerateCode) = True AndAlso CSng(oOffsetExpr.GenerateCode) >= 0 Then
                    ' if (bar - constant >=0) 
                    oOffsetTest = New CExprOperator(New CExprOperator(New CExprVariableReference("Bar"), CExprOperator.enuOperator.enuSubstract, oOffsetExpr), CExprOperator.enuOperator.enuLargerOrEqual, New CExprLiteral("0"))
                Else
                    ' (bar - m >= 0) && (m >= 0)
                    oOffsetTest = New CExprOperator( _
                        New CExprOperator(New CExprOperator(New CExprVariableReference("Bar"), CExprOperator.enuOperator.enuSubstract, oOffsetExpr), CExprOperator.enuOperator.enuLargerOrEqual, New CExprLiteral("0")), _
                        CExprOperator.enuOperator.enuANDALSO, _
                        New CExprOperator(oOffsetExpr, CExprOperator.enuOperator.enuLargerOrEqual, New CExprLiteral("0")))
                End If
            End If
        End If

        ' ==== Only add the offset test if it isn't already included
        If oOffsetTest Is Nothing = False Then
            oOffsetTest = DirectCast(oOffsetTest.Clone, CExprOperator)

            For i As Integer = 0 To aoIfTest.Length - 1
                ' A test is left out when an equal one is already collected, or when either test's
                ' generated text contains the other's.
                If aoIfTest(i).CompareTo(oOffsetTest) = 0 OrElse aoIfTest(i).GenerateCode.Contains(oOffsetTest.GenerateCode) OrElse oOffsetTest.GenerateCode.Contains(aoIfTest(i).GenerateCode) Then
                    bAdd = False
                    Exit For
                End If
            Next
            If bAdd = True Then
                ' Growing the array by one keeps the tests in the order they were found.
                ReDim Preserve aoIfTest(aoIfTest.Length)
                aoIfTest(aoIfTest.Length - 1) = oOffsetTest
            End If
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            DetermineBarOffsetExpr(oInfo, aoExpr(i), bRecurseStatements, aoIfTest)
        Next

        'Recurse all of the inner statements.
        If bRecurseStatements = True AndAlso TypeOf oExpr Is CStatementBase Then
            asStatements = DirectCast(oExpr, CStatementBase).Statements
            For i As Integer = 0 To asStatements.Length - 1
                DetermineBarOffsetExpr(oInfo, asStatements(i), bRecurseStatements, aoIfTest)
            Next
        End If

    End Sub

#End Region

#Region "3rd Parse Functions - Process Return"

    ''' <summary>
    ''' Decides how a function with oInfo.oReturnType returns. If the block ends in its only return,
    ''' and that return gives either a variable of exactly the return type or a simple call whose
    ''' return type matches, the return moves unchanged into oReturnCode. Otherwise each return in
    ''' the block becomes an assignment to the return variable plus Goto ReturnLabel, and
    ''' oReturnCode returns that variable. Without a return type nothing is done.
    ''' </summary>
    Private Shared Sub ProcessReturn(ByVal oInfo As CParseInfo, ByVal oVBA As CStatements)
        Dim oVarExpr As CExprVariableReference
        Dim oFuncCall As CExprFunctionCall
        Dim aoArgs As CStatementBase()
        Dim aoSubArgs As CStatementBase()
        Dim oReturn As CStatementReturn
        Dim oTypeInfo As Type = Nothing
        Dim aoArgTypes As Type()
        Dim bSimpleReturnFound As Boolean = False
        Dim bFoundAdditionalReturn As Boolean = False

        ' Empty statements are dropped first, so that the last element is the real final
        ' statement.
        oVBA.RemoveEmpty()
        If oInfo.oReturnType Is Nothing Then Return

        'Process the return line.
        aoArgs = oVBA.TopStatements
        If aoArgs.Length > 0 AndAlso TypeOf aoArgs(aoArgs.Length - 1) Is CStatementReturn = True Then
            oReturn = DirectCast(aoArgs(aoArgs.Length - 1), CStatementReturn)

            'make sure there is no other return statement
            For i As Integer = 0 To aoArgs.Length - 2
                'Find any additional return statement and exit the loop.
                If TypeOf aoArgs(i) Is CStatementReturn = True Then
                    bFoundAdditionalReturn = True
                    Exit For
                End If

                'Look inside the statement for a return.
                aoSubArgs = aoArgs(i).Statements
                ' The statements that the Statements property gives for each earlier statement are
                ' also searched for a return.
                For j As Integer = 0 To aoSubArgs.Length - 1
                    'Find any additional return statement and exit the loop.
                    If TypeOf aoSubArgs(j) Is CStatementReturn Then
                        bFoundAdditionalReturn = True
                        Exit For
                    End If
                Next
            Next

            ' Determine if the return expression is a simple function (one that doesn't contain arrays), and is the sbame type as what we are looking for.
            If bFoundAdditionalReturn = False Then
                ' A returned call qualifies only if IsSimpleFunction accepts it, the function
                ' resolves, and its return type is the same Type object as oInfo.oReturnType.
                If TypeOf oReturn.ReturnExpression Is CExprFunctionCall Then
                    oFuncCall = DirectCast(oReturn.ReturnExpression, CExprFunctionCall)
                    If IsSimpleFunction(oInfo, oFuncCall) = True AndAlso GetArgType(oInfo, oFuncCall, aoArgTypes, oTypeInfo) = True AndAlso oTypeInfo Is oInfo.oReturnType Then
                        bSimpleReturnFound = True
                    End If
                    ' Figure out if the return expression is returning a variable
                ElseIf TypeOf oReturn.ReturnExpression Is CExprVariableReference Then
                    ' A returned variable qualifies by its registered type, which is compared with
                    ' the return type below.
                    oVarExpr = DirectCast(oReturn.ReturnExpression, CExprVariableReference)
                    oTypeInfo = oInfo.colVars(oVarExpr.VariableName).oType
                    bSimpleReturnFound = True
                End If
            End If

            'If we have a simple (i.e, a = somescalarfunction(x)) and single return, then do the return without converting the statement, otherwise make oType a return statement.
            If bSimpleReturnFound = True AndAlso oTypeInfo Is oInfo.oReturnType Then
                ' The final return stays as it is in the Return section and is removed from the
                ' loop body.
                oInfo.oReturnCode.Add(aoArgs(aoArgs.Length - 1))
                oVBA.Remove(aoArgs.Length - 1)
                Return
            End If
        End If

        ' Process all of the return statements using goto
        ProcessReturn(DirectCast(oVBA, CStatementBase), oInfo.oReturnType)

        'Add the return statement to the return code section
        oInfo.oReturnCode.Add(New CStatementReturn(New CExprVariableReference(GetReturnVarName(oInfo.oReturnType))))
    End Sub

    ''' <summary>
    ''' Replaces each return in the tree with a block that assigns its expression to the return
    ''' variable and jumps to ReturnLabel, which Baronize places at the end of the loop body. Other
    ''' statements are searched through TopStatements, which are then written back.
    ''' </summary>
    Private Shared Sub ProcessReturn(ByRef oStatement As CStatementBase, ByVal oReturnType As Type)
        Dim oReturnExpr As CExprBase
        Dim oNewStatement As CStatements
        Dim aoStatements As CStatementBase()

        If TypeOf oStatement Is CStatementReturn = True Then
            oReturnExpr = DirectCast(oStatement, CStatementReturn).ReturnExpression
            oNewStatement = New CStatements()
            oNewStatement.Add(New CStatementAssignment(New CExprVariableReference(GetReturnVarName(oReturnType)), oReturnExpr))
            oNewStatement.Add(New CStatementGoto("ReturnLabel"))
            oStatement = oNewStatement
            Return
        End If

        ' recurse through all of our statements and expressions
        aoStatements = oStatement.TopStatements
        For i As Integer = 0 To aoStatements.Length - 1
            ProcessReturn(aoStatements(i), oReturnType)
        Next
        oStatement.TopStatements = aoStatements
    End Sub

#End Region

#Region "3rd Parse Functions - Process Plot Calls"

    ''' <summary>
    ''' Inserts Bar as the first argument of each call statement whose procedure name starts with
    ''' _plot (ignoring case), so _plot(a, b) becomes _plot(Bar, a, b) and keeps its source line.
    ''' The call is rebuilt as a new object. Other statements are searched recursively, but call
    ''' statements are not descended into.
    ''' </summary>
    Private Shared Sub ProcessPlotCalls(ByRef oStatement As CStatementBase)
        Dim oStatementCall As CStatementCall
        Dim oFuncCall As CExprFunctionCall
        Dim aoExpressions As CExprBase()
        Dim asStatements As CStatementBase()

        If TypeOf oStatement Is CStatementCall = True Then
            oStatementCall = DirectCast(oStatement, CStatementCall)
            If oStatementCall.FunctionName.StartsWith("_plot", StringComparison.CurrentCultureIgnoreCase) = True Then

                oFuncCall = DirectCast(oStatementCall.TopExpressions(0), CExprFunctionCall)
                aoExpressions = oFuncCall.TopExpressions

                ' Add extra variable to store which bar is being assigned to.
                ReDim Preserve aoExpressions(aoExpressions.Length)
                ' The arguments are shifted right starting from the end, so nothing is overwritten
                ' before it has been moved.
                For i As Integer = aoExpressions.Length - 1 To 1 Step -1
                    aoExpressions(i) = aoExpressions(i - 1)
                Next
                aoExpressions(0) = New CExprVariableReference("Bar")
                oFuncCall = New CExprFunctionCall(oFuncCall.FunctionName, aoExpressions)
                oStatement = New CStatementCall(oFuncCall)
                oStatement.SourceLineNumber = oStatementCall.SourceLineNumber
            End If
        Else
            ' recurse through all of our statements and expressions
            asStatements = oStatement.TopStatements
            For i As Integer = 0 To asStatements.Length - 1
                ProcessPlotCalls(asStatements(i))
            Next
            oStatement.TopStatements = asStatements
        End If
    End Sub

#End Region

#Region "3rd Parse - Array Creation, Simple Function and Operator Determination"

    ''' <summary>
    ''' Adds preamble declarations for the Open, High, Low, Close and Volume arrays bound to the
    ''' SymbolData fields, for NumRec and the Bar counter and, when there is a return type, for a
    ''' return array sized NumRec-1. It also puts code at the start of oParsed that trims the five
    ''' price arrays to NumRec entries, then registers the default variables in oInfo.colVars.
    ''' </summary>
    Private Shared Sub AddPreamble(ByVal oInfo As CParseInfo)
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Open", GetType(Single()), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.ArrOpen")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("High", GetType(Single()), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.ArrHigh")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Low", GetType(Single()), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.ArrLow")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Close", GetType(Single()), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.ArrClose")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Volume", GetType(Single()), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.ArrVolume")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("NumRec", GetType(Integer), CStatementVariableDeclaration.enuAccess.enuDim, New CExprLiteral("SymbolData.NumRec")))
        oInfo.oPreamble.Add(New CStatementVariableDeclaration("Bar", GetType(Integer), CStatementVariableDeclaration.enuAccess.enuDim, Nothing))
        If oInfo.oReturnType Is Nothing = False Then
            oInfo.oPreamble.Add(New CStatementVariableDeclaration(GetReturnVarName(oInfo.oReturnType), oInfo.oReturnType, CStatementVariableDeclaration.enuAccess.enuDim, Nothing, "NumRec-1"))
        End If

        ' Resize any symbol arrays that are larger than NumRec, which can occur in a (through the watchlist), calculated symbols
        oInfo.oParsed.Add(New CStatementLiteral("' In certain cases the arrays are bigger than actual number of records. Resize them so they are correct."))
        ' Only the length of Close is tested; ReDim Preserve keeps the first NumRec values of each
        ' array.
        oInfo.oParsed.Add(New CStatementLiteral("If NumRec < Close.Length Then"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Open(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve High(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Low(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Close(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("    ReDim Preserve Volume(NumRec-1)"))
        oInfo.oParsed.Add(New CStatementLiteral("End If"))
        oInfo.oParsed.Add(New CStatementLiteral(""))

        ' Runs after DetermineVariableType has left oInfo.colVars empty, so the defaults are the
        ' first entries there.
        SetDefaultVariables(oInfo.colVars, oInfo.oReturnType)
    End Sub

    ''' <summary>
    ''' Checks that each variable in the expression has a settled value, with no variable exempt.
    ''' </summary>
    Private Shared Function IsDetermined(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase) As Boolean
        Return IsDetermined(oInfo, oExpr, Nothing)
    End Function

    ''' <summary>
    ''' True when each node is a literal, call, operator or indexer, or a variable that is
    ''' sRootArgument or is not reassigned and is either determined or never assigned. All children
    ''' must pass as well. An unknown variable or any other kind of node fails. With root a, a = a +
    ''' 1 passes, while b + 1 fails once b has been assigned but not yet determined.
    ''' </summary>
    Private Shared Function IsDetermined(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase, ByVal sRootArgument As String) As Boolean
        Dim oInfoItem As TypeDeclInfo
        Dim aoExprs As CExprBase()
        Dim sVarName As String

        Select Case True
            Case TypeOf oExpr Is CExprLiteral
                'Literal values are ok

            Case TypeOf oExpr Is CExprVariableReference
                ' Variables must either be in the list of determined variables, or be set to something
                ' inside the list.
                sVarName = DirectCast(oExpr, CExprVariableReference).VariableName
                If oInfo.colVars.ContainsKey(sVarName) = False Then Return False
                oInfoItem = oInfo.colVars(sVarName)
                ' Under Option Compare Text this match ignores case; the root variable is accepted
                ' whatever its flags are.
                If sVarName = sRootArgument Then
                ElseIf oInfoItem.bDetermined = False And oInfoItem.bNeverAssigned = False Then
                    ' Variables that were assigned but are still undetermined fail; variables that
                    ' were never assigned pass.
                    Return False
                ElseIf oInfoItem.bReassign = True Then
                    Return False
                End If

            Case TypeOf oExpr Is CExprFunctionCall, TypeOf oExpr Is CExprOperator, TypeOf oExpr Is CExprArrayIndexer
                ' all function calls and operators are ok.

            Case Else
                Return False
        End Select

        'Make sure all of the children are determined.
        aoExprs = oExpr.TopExpressions
        For i As Integer = 0 To aoExprs.Length - 1
            If IsDetermined(oInfo, aoExprs(i), sRootArgument) = False Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region "Parsing to determine if we can pull the assignment from the Bar loop"

    ''' <summary>
    ''' Reports whether any variable used by oExpr is assigned elsewhere in oStatement, the block
    ''' whose element nItem is the statement under test. Other elements are searched fully, while
    ''' for element nItem only its nested statements are searched. For an assignment, the target is
    ''' checked against every other assignment, and so are its right-side variables except the
    ''' target itself, so x = x + Close is not blocked by its own write. Baronize hoists a statement
    ''' only when this returns False.
    ''' </summary>
    Private Shared Function AnyCodeAssignments(ByVal oExpr As CExprBase, ByVal sExcludeVar As String, ByVal oStatement As CStatementBase, ByVal nItem As Integer) As Boolean
        Dim aoExpr As CExprBase()
        Dim aoStatements As CStatementBase()
        Dim oAssignExpr As CExprBase
        Dim oAssignStatement As CStatementAssignment
        Dim sVarName As String

        If TypeOf oExpr Is CExprVariableReference = True Then
            ' Determine if there is any assignments to the variable via an code in the statement
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName
            If TypeOf oStatement Is CStatementAssignment AndAlso sVarName <> sExcludeVar Then
                'Determine if the assignment is to our variable.  If so, then it is what we are looking for.
                oAssignExpr = DirectCast(oStatement, CStatementAssignment).LeftExpression
                If TypeOf oAssignExpr Is CExprVariableReference AndAlso StrComp(DirectCast(oAssignExpr, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then
                    Return True
                End If

            Else
                aoStatements = oStatement.TopStatements
                For i As Integer = 0 To aoStatements.Length - 1
                    If i <> nItem Then
                        If AnyCodeAssignments(oExpr, sExcludeVar, aoStatements(i), -1) = True Then
                            Return True
                        End If
                    Else
                        'some stuff on the line so it has to come out of the for loop.
                        For j As Integer = 0 To aoStatements(i).TopStatements.Length - 1
                            If AnyCodeAssignments(oExpr, sExcludeVar, aoStatements(i).TopStatements(j), -1) = True Then
                                Return True
                            End If
                        Next
                    End If
                Next
            End If

        ElseIf TypeOf oExpr Is CStatementAssignment Then
            'See if this is an assignment, because we can enver have an assignment on a bar for-loop,
            oAssignStatement = DirectCast(oExpr, CStatementAssignment)
            If TypeOf oAssignStatement.LeftExpression Is CExprVariableReference = True Then
                sVarName = DirectCast(oAssignStatement.LeftExpression, CExprVariableReference).VariableName

                'See if the variable is relient on itself
                If AnyCodeAssignments(oAssignStatement.LeftExpression, Nothing, oStatement, nItem) = True Then Return True

                'Look to see if the variable is set by anyone else, otherwise don't check if we reference ourself
                If AnyCodeAssignments(oAssignStatement.RightExpression, sVarName, oStatement, nItem) = True Then Return True
            Else
                ' With a target that is not a variable, only the right side's variables are
                ' checked.
                If AnyCodeAssignments(oAssignStatement.RightExpression, Nothing, oStatement, nItem) = True Then Return True
            End If

        Else
            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                If AnyCodeAssignments(aoExpr(i), sExcludeVar, oStatement, nItem) = True Then Return True
            Next

            ' Nested statements are checked without the exclusion, so their own targets count.
            If TypeOf oExpr Is CStatementBase Then
                aoStatements = DirectCast(oExpr, CStatementBase).TopStatements
                For i As Integer = 0 To aoStatements.Length - 1
                    If AnyCodeAssignments(aoStatements(i), Nothing, oStatement, nItem) = True Then Return True
                Next
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reports whether any variable in oExpr is assigned within oStatement. For a block, elements 0
    ''' through nItem inclusive are searched (all of them when nItem is -1); for another kind of
    ''' statement, its nested statements are searched. The child expressions of oExpr, and its child
    ''' statements when it is a statement, are checked the same way.
    ''' </summary>
    Private Shared Function PriorCodeAssigns(ByVal oExpr As CExprBase, ByVal oStatement As CStatementBase, ByVal nItem As Integer) As Boolean
        Dim oCode As CStatements
        Dim oAssignExpr As CExprBase
        Dim sVarName As String
        Dim aoStatements As CStatementBase()
        Dim aoExpr As CExprBase()

        ' ==== Determine if there is any references to the variable in the statement
        If TypeOf oExpr Is CExprVariableReference Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName
            If TypeOf oStatement Is CStatementAssignment Then
                'Determine if the assignment is to our variable.  If so, then it is what we are looking for.
                oAssignExpr = DirectCast(oStatement, CStatementAssignment).LeftExpression
                If TypeOf oAssignExpr Is CExprVariableReference AndAlso StrComp(DirectCast(oAssignExpr, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then
                    Return True
                End If

            ElseIf TypeOf oStatement Is CStatements Then
                oCode = DirectCast(oStatement, CStatements)
                Dim nLastItem As Integer
                If nItem = -1 Then
                    nLastItem = oCode.Count - 1
                Else
                    nLastItem = nItem
                End If
                For j As Integer = 0 To nLastItem
                    ' See if any of the statements prior to this one make reassignment to the variable
                    If PriorCodeAssigns(oExpr, oCode(j), -1) = True Then Return True
                Next

            Else
                ' ==== Determine if any of the statements within this one assign a value to the expression
                aoStatements = oStatement.TopStatements
                For j As Integer = 0 To aoStatements.Length - 1
                    If PriorCodeAssigns(oExpr, aoStatements(j), -1) = True Then Return True
                Next
            End If
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If PriorCodeAssigns(aoExpr(i), oStatement, nItem) = True Then Return True
        Next

        If TypeOf oExpr Is CStatementBase Then

            ' ==== Determine if any of the statements within this one assign a value to the expression
            aoStatements = DirectCast(oExpr, CStatementBase).TopStatements
            For j As Integer = 0 To aoStatements.Length - 1
                If PriorCodeAssigns(aoStatements(j), oStatement, nItem) = True Then Return True
            Next

        End If

        Return False
    End Function

    ''' <summary>
    ''' True when no variable reference occurs anywhere in the tree, so 2 + 3 and a call on literals
    ''' both count; any variable makes it False.
    ''' </summary>
    Private Shared Function IsLiteralExpression(ByVal oExpr As CExprBase) As Boolean
        Dim aoExpr As CExprBase()

        If TypeOf oExpr Is CExprVariableReference = True Then
            Return False
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If IsLiteralExpression(aoExpr(i)) = False Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' True when oExpr is a call whose arguments are each a literal for a scalar parameter, a
    ''' variable of exactly the parameter type, or a nested simple call that returns exactly the
    ''' parameter type. An operator, an indexer or another kind of node as an argument makes it
    ''' False, as does a type mismatch; a call with no arguments is simple.
    ''' </summary>
    Private Shared Function IsSimpleFunction(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase) As Boolean
        Dim oFuncCall As CExprFunctionCall
        Dim oVarRef As CExprVariableReference
        Dim aoExpr As CExprBase()
        Dim oReturnType As Type
        Dim aoArgTypes As Type()
        Dim oInnerType As Type
        Dim aoInnerArgTypes As Type()

        'Make sure that the function is a simple one; namely, the arguments are only plain constants or variables.
        If TypeOf oExpr Is CExprFunctionCall = False Then
            Return False
        End If
        oFuncCall = DirectCast(oExpr, CExprFunctionCall)
        ' aoArgTypes has one entry per parameter; for an unknown function each entry is Object, so
        ' only Object variables match.
        GetArgType(oInfo, oFuncCall, aoArgTypes, oReturnType)
        aoExpr = oFuncCall.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            Select Case True
                Case TypeOf aoExpr(i) Is CExprOperator
                    Return False
                Case TypeOf aoExpr(i) Is CExprArrayIndexer
                    Return False

                Case TypeOf aoExpr(i) Is CExprLiteral
                    If aoArgTypes(i).IsArray = True Then Return False

                Case TypeOf aoExpr(i) Is CExprVariableReference
                    oVarRef = DirectCast(aoExpr(i), CExprVariableReference)
                    If aoArgTypes(i) Is oInfo.colVars(oVarRef.VariableName).oType = False Then Return False

                Case TypeOf aoExpr(i) Is CExprFunctionCall
                    oFuncCall = DirectCast(aoExpr(i), CExprFunctionCall)
                    If IsSimpleFunction(oInfo, oFuncCall) = False Then Return False
                    GetArgType(oInfo, oFuncCall, aoInnerArgTypes, oInnerType)
                    If aoArgTypes(i) Is oInnerType = False Then Return False
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' True when the tree contains no function call at any depth: a + 2 and Close[1] are simple,
    ''' while abs(a) and abs(a) + 2 are not.
    ''' </summary>
    Private Shared Function IsSimpleExpression(ByVal oExpr As CExprBase) As Boolean
        Dim aoExpr As CExprBase()

        If TypeOf oExpr Is CExprFunctionCall = True Then
            Return False
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If IsSimpleExpression(aoExpr(i)) = False Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' True when an operator appears anywhere in the tree, including inside call arguments.
    ''' </summary>
    Private Shared Function IsOperatorExpression(ByVal oExpr As CExprBase) As Boolean
        Dim aoExpr As CExprBase()

        If TypeOf oExpr Is CExprOperator = True Then
            Return True
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If IsOperatorExpression(aoExpr(i)) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' True when the expression yields a per-bar array: an array-typed variable, a bar offset of an
    ''' array, a call whose return type is an array, or any node with such a child. An indexer
    ''' counts as scalar and its children are not searched, so Close is an array expression while
    ''' Close[Bar] is not.
    ''' </summary>
    Private Shared Function IsArrayExpression(ByVal oInfo As CParseInfo, ByVal oExpr As CExprBase) As Boolean
        Dim aoExpr As CExprBase()
        Dim oInfoItem As TypeDeclInfo
        Dim sVarName As String
        Dim aoArgTypes As Type()
        Dim oReturnType As Type

        If TypeOf oExpr Is CExprVariableReference = True Then
            sVarName = DirectCast(oExpr, CExprVariableReference).VariableName
            ' Keyed SortedList lookup; a name missing from colVars raises KeyNotFoundException.
            oInfoItem = oInfo.colVars(sVarName)
            If oInfoItem.oType.IsArray = True Then Return True
        ElseIf TypeOf oExpr Is CExprOperator AndAlso DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            Return IsArrayExpression(oInfo, DirectCast(oExpr, CExprOperator).LeftExpression)
        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            Return False
        ElseIf TypeOf oExpr Is CExprFunctionCall Then
            'Actual array expression is determined by the return type.
            GetArgType(oInfo, DirectCast(oExpr, CExprFunctionCall), aoArgTypes, oReturnType)
            If oReturnType IsNot Nothing AndAlso oReturnType.IsArray = True Then Return True
        End If

        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If IsArrayExpression(oInfo, aoExpr(i)) = True Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Only non-parameter array targets are tested; for those, the right side must read the target
    ''' directly rather than through a bar offset or an indexer.
    ''' </summary>
    Private Shared Function IsPlainSelfReferer(ByVal oInfo As CParseInfo, ByVal oAssignment As CStatementAssignment) As Boolean
        Dim oInfoItem As TypeDeclInfo
        Dim sVarName As String

        If TypeOf oAssignment.LeftExpression Is CExprVariableReference = True Then
            sVarName = DirectCast(oAssignment.LeftExpression, CExprVariableReference).VariableName
            oInfoItem = oInfo.colVars(sVarName)
            If oInfoItem.oType.IsArray = True AndAlso oInfoItem.bParam = False Then
                Return IsPlainSelfReferer(oAssignment.RightExpression, sVarName)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when sVarName appears as a bare variable in the tree outside any bar offset or indexer,
    ''' matched without regard to case: for a, a + 1 gives True while a[1] + 1 gives False. An empty
    ''' or missing name gives False.
    ''' </summary>
    Private Shared Function IsPlainSelfReferer(ByVal oExpr As CExprBase, ByVal sVarName As String) As Boolean
        Dim aoExpr As CExprBase()

        If sVarName Is Nothing OrElse sVarName.Length = 0 Then
            Return False
        End If

        ' Make sure that the variable is referring to itself, but it only refers to itself by a plain value (not an array reference).
        If TypeOf oExpr Is CExprVariableReference Then
            Return StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0
        ElseIf TypeOf oExpr Is CExprOperator AndAlso DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            ' If it is [..] or [{bar}] only then it is to be left at the top. for instance [x][bar].
            Return False
        ElseIf TypeOf oExpr Is CExprArrayIndexer Then
            ' If it is [..] or [{bar}] only then it is to be left at the top. for instance [x][bar].
            Return False
        Else
            aoExpr = oExpr.TopExpressions
            For i As Integer = 0 To aoExpr.Length - 1
                If IsPlainSelfReferer(aoExpr(i), sVarName) = True Then Return True
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' True when the statement is a return or contains one at any depth of TopStatements; Baronize
    ''' keeps such statements in the loop.
    ''' </summary>
    Private Shared Function IsReturnStatement(ByVal oStatement As CStatementBase) As Boolean
        If TypeOf oStatement Is CStatementReturn Then Return True

        'Look inside the statement for a return.
        For Each oInnerStatement As CStatementBase In oStatement.TopStatements
            If IsReturnStatement(oInnerStatement) = True Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' For an assignment to a variable, reports whether that variable is mentioned in oStatement
    ''' before position nItem. Block elements 0 to nItem - 1 (all of them when nItem is -1) are
    ''' searched recursively, and then oStatement's own top expressions; a compound test statement
    ''' checks each of its nested statements against the same range. In [y = x * 2, x = Close], the
    ''' test for element 1 finds x in element 0, so x = Close is not hoisted.
    ''' </summary>
    Private Shared Function PriorCodeUse(ByVal oTestExpr As CExprBase, ByVal oStatement As CExprBase, ByVal nItem As Integer) As Boolean
        Dim aoExpr As CExprBase()
        Dim aoStatements As CStatementBase()
        Dim oAssignStatement As CStatementAssignment
        Dim sVarName As String
        Dim nLastStatement As Integer

        'Determine if our test expression is an assignment statement with an lvalue variable.
        If TypeOf oTestExpr Is CStatementAssignment Then
            oAssignStatement = DirectCast(oTestExpr, CStatementAssignment)
            If TypeOf oAssignStatement.LeftExpression Is CExprVariableReference Then
                sVarName = DirectCast(oAssignStatement.LeftExpression, CExprVariableReference).VariableName

                ' See if there are any usage of the variable in *any* other statements or expressions in the current statement.
                If TypeOf oStatement Is CStatementBase Then
                    aoStatements = DirectCast(oStatement, CStatementBase).TopStatements
                    If nItem = -1 Then
                        nLastStatement = aoStatements.Length - 1
                    Else
                        ' nItem - 1 stops before the statement under test, so its own text is not
                        ' counted.
                        nLastStatement = nItem - 1
                    End If
                    For j As Integer = 0 To nLastStatement
                        If PriorCodeUse(oTestExpr, aoStatements(j), -1) = True Then Return True
                    Next
                End If

                'See if we use the variable in any other expression before assigning to it.
                aoExpr = oStatement.TopExpressions
                For i As Integer = 0 To aoExpr.Length - 1
                    If TypeOf aoExpr(i) Is CExprVariableReference Then
                        If StrComp(DirectCast(aoExpr(i), CExprVariableReference).VariableName, sVarName, CompareMethod.Text) = 0 Then Return True
                    Else
                        If PriorCodeUse(oTestExpr, aoExpr(i), -1) = True Then Return True
                    End If
                Next
            End If
        End If

        'Check all of our statements and expressions for variable uses
        If TypeOf oTestExpr Is CStatementBase Then
            aoStatements = DirectCast(oTestExpr, CStatementBase).TopStatements
            For i As Integer = 0 To aoStatements.Length - 1
                If PriorCodeUse(aoStatements(i), oStatement, nItem) = True Then Return True
            Next
        End If

        'No use found
        Return False
    End Function

    ''' <summary>
    ''' True when a variable named sVariable appears anywhere in the expression or its nested
    ''' statements; the = comparison ignores case because of Option Compare Text. Nothing or an
    ''' empty name gives False, which ProcessAssignment relies on for targets that are not
    ''' variables.
    ''' </summary>
    Private Shared Function UsesVariable(ByVal oExpr As CExprBase, ByVal sVariable As String) As Boolean
        Dim aoExpr As CExprBase()
        Dim aoStatements As CStatementBase()

        If sVariable Is Nothing OrElse sVariable.Length = 0 Then
            Return False
        End If

        ' if we are referring to a variable
        If TypeOf oExpr Is CExprVariableReference = True Then
            Return CType(oExpr, CExprVariableReference).VariableName = sVariable
        End If

        ' Check for usage by recursively checking each expression
        aoExpr = oExpr.TopExpressions
        For i As Integer = 0 To aoExpr.Length - 1
            If UsesVariable(aoExpr(i), sVariable) = True Then Return True
        Next

        ' check for usage in the statements of the expression
        If TypeOf oExpr Is CStatementBase Then
            aoStatements = DirectCast(oExpr, CStatementBase).TopStatements
            For i As Integer = 0 To aoStatements.Length - 1
                If UsesVariable(aoStatements(i), sVariable) = True Then Return True
            Next
        End If

        'No variable usage found
        Return False
    End Function

    ' Get the call argument types and the return type for a function
    Private Shared Function GetArgType(ByVal oInfo As CParseInfo, ByVal oFunc As CExprFunctionCall, ByRef aoArgTypes As Type(), ByRef oReturnType As Type) As Boolean
        ' Callers that only need the types drop the found flag; the Boolean result is False both
        ' for unknown functions and for rejected argument counts.
        Dim bFoundMethod As Boolean

        Return GetArgTypeEx(oInfo, oFunc, aoArgTypes, oReturnType, bFoundMethod)
    End Function

    ''' <summary>
    ''' Resolves the parameter and return types of a call by asking delNativeArgType, then
    ''' delVBAArgType, and then handling IIF itself; the first lookup that sets bFoundMethod wins,
    ''' and its result is returned. Unknown functions get Object for each parameter and for the
    ''' return, with False returned and bFoundMethod left False. For IIF the branch types decide:
    ''' IIF(c, Close, 0), with Close as Single() and 0 as Single, gives Single for both branches and
    ''' for the result.
    ''' </summary>
    Private Shared Function GetArgTypeEx(ByVal oInfo As CParseInfo, ByVal oFunc As CExprFunctionCall, ByRef aoArgTypes As Type(), ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
        Dim bRetVal As Boolean
        Dim oReturnTypeTrue As Type
        Dim oReturnTypeFalse As Type

        bFoundMethod = False
        If oInfo.delNativeArgType Is Nothing = False Then

            'Setup the parameter types
            ReDim aoArgTypes(oFunc.NumParameters - 1)
            For i As Integer = 0 To oFunc.NumParameters - 1
                ' Arguments whose generated code starts with a double quote are typed as String
                ' before the native lookup fills the rest.
                If oFunc.TopExpressions(i).GenerateCode.StartsWith("""") Then
                    aoArgTypes(i) = GetType(String)
                End If
            Next

            'Determine the actual argument types
            bRetVal = oInfo.delNativeArgType(oInfo.sVBAPath, oFunc.FunctionName, oFunc.NumParameters, oInfo.bLinkToCustom, aoArgTypes, oReturnType, bFoundMethod)
            If bFoundMethod = True Then Return bRetVal
        End If

        'Check VBA 
        If oInfo.delVBAArgType Is Nothing = False Then
            bRetVal = oInfo.delVBAArgType(oInfo.sVBAPath, oFunc.FunctionName, oFunc.NumParameters, oInfo.bLinkToCustom, aoArgTypes, oReturnType, bFoundMethod)
            If bFoundMethod = True Then Return bRetVal
        End If

        ' Funtions that don't really exist in COM
        If StrComp(oFunc.FunctionName, "IIF", CompareMethod.Text) = 0 Then
            bFoundMethod = True
            ' IIF is recognised even with the wrong number of arguments, so validation can report
            ' it.
            If oFunc.NumParameters <> 3 Then Return False
            ReDim aoArgTypes(2)
            aoArgTypes(0) = GetType(Boolean)

            'Determine return types based on the two returns.
            oReturnTypeTrue = DetermineReturnType(oInfo, oFunc.TopExpressions(1))
            oReturnTypeFalse = DetermineReturnType(oInfo, oFunc.TopExpressions(2))
            ' Type objects are compared by reference; when one branch is an array of the other's
            ' type, the scalar type is used.
            If oReturnTypeTrue Is oReturnTypeFalse Then
                aoArgTypes(1) = oReturnTypeTrue
                aoArgTypes(2) = oReturnTypeTrue
                oReturnType = oReturnTypeTrue
            ElseIf oReturnTypeTrue.IsArray = True AndAlso oReturnTypeFalse.IsArray = False AndAlso oReturnTypeTrue.GetElementType Is oReturnTypeFalse Then
                aoArgTypes(1) = oReturnTypeFalse
                aoArgTypes(2) = oReturnTypeFalse
                oReturnType = oReturnTypeFalse
            ElseIf oReturnTypeFalse.IsArray = True AndAlso oReturnTypeTrue.IsArray = False AndAlso oReturnTypeFalse.GetElementType Is oReturnTypeTrue Then
                aoArgTypes(1) = oReturnTypeTrue
                aoArgTypes(2) = oReturnTypeTrue
                oReturnType = oReturnTypeTrue
            Else
                aoArgTypes(1) = GetType(Object)
                aoArgTypes(2) = GetType(Object)
                oReturnType = GetType(Object)
            End If
            Return True

        Else
            'Function not found, make all of the arguments objects
            ReDim aoArgTypes(oFunc.NumParameters - 1)
            For i As Integer = 0 To oFunc.NumParameters - 1
                aoArgTypes(i) = GetType(Object)
            Next
            oReturnType = GetType(Object)
        End If

        Return False
    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Combines two guard conditions: either may be Nothing, equal ones (by CompareTo) collapse
    ''' into one, and different ones are joined with AndAlso.
    ''' </summary>
    Private Shared Function GetVarBarOffset(ByVal oBarOffset1 As CExprOperator, ByVal oBaroffset2 As CExprOperator) As CExprOperator
        If oBarOffset1 Is Nothing Then
            Return oBaroffset2
        ElseIf oBaroffset2 Is Nothing Then
            Return oBarOffset1
        ElseIf oBarOffset1.CompareTo(oBaroffset2) = 0 Then
            Return oBarOffset1
        Else
            ' If multiple if-tests happen, then do an and to get only one if-test - at the cost of speed
            Return New CExprOperator(oBarOffset1, CExprOperator.enuOperator.enuANDALSO, oBaroffset2)
        End If
    End Function

    ''' <summary>
    ''' Builds a name not yet in oInfo.colVars by appending _n to the base. Counting starts at
    ''' colVars.Count - 12 (never below 0) and is incremented before the first try, so with 15
    ''' variables the first candidate is base_4, then base_5, and so on. A base that is not a valid
    ''' identifier has its dots turned into underscores and, if still invalid, is replaced by
    ''' afExpr.
    ''' </summary>
    Private Shared Function UniqueName(ByVal oInfo As CParseInfo, ByVal sBaseName As String) As String
        Dim sVarName As String
        Dim i As Integer

        i = oInfo.colVars.Count - 12
        If i < 0 Then i = 0

        If CTokenize.IsName(sBaseName, False) = False Then
            sBaseName = Replace(sBaseName, ".", "_", , , CompareMethod.Text)
            If CTokenize.IsName(sBaseName, False) = False Then
                sBaseName = "afExpr"
            End If
        End If

        Do
            i = i + 1
            sVarName = sBaseName & "_" & i.ToString
        Loop While oInfo.colVars.ContainsKey(sVarName)

        Return sVarName
    End Function

    ''' <summary>
    ''' Returns one line of text per variable, in key order, giving its name, Determined or
    ''' Undetermined, and Array or Non-Array.
    ''' </summary>
    Private Shared Function DumpVars(ByVal colVars As SortedList(Of String, TypeDeclInfo)) As String
        Dim sVars As String
        Dim oInfo As TypeDeclInfo

        sVars = ""
        For i As Integer = 0 To colVars.Count - 1
            oInfo = colVars.Item(colVars.Keys(i))
            sVars = sVars & oInfo.sVarName & " " & CStr(IIf(oInfo.bDetermined = True, "Determined", "Undetermined")) & " " & CStr(IIf(oInfo.oType.IsArray = True, "Array", "Non-Array")) & vbNewLine
        Next
        Return sVars
    End Function

#End Region

End Class
