' Carries one parse run's inputs, lookup delegates and status, together with the statement lists
' and variable tables built here. ParseInternal in CParser creates one instance and hands it on to
' the tokenizing and conversion stages.
#If Evretix <> 0 Or OTLib <> 1 Or PerformanceCenter <> 0 Then
Imports System.Collections.Generic

Friend Class CParseInfo
    Public ReadOnly sStartRec As String
    Public ReadOnly sEndRec As String
    Public ReadOnly sVBAPath As String 'path to VBA script file
    Public ReadOnly oReturnType As System.Type 'if non-nothing, function returns a value whose type is specified by oreturn type
    Public ReadOnly bLinkToCustom As Boolean 'true=VBA VBA functions can be linked with custom libraries, too
    Public ReadOnly oStatus As CParseStatus

    Public ReadOnly delTranslate As CParser.DelegateTranslateFunctionName
    Public ReadOnly delNativeArgType As CParser.DelegateGetArgType
    Public ReadOnly delVBAArgType As CParser.DelegateGetArgType
    Public ReadOnly delIsNETConstant As CParser.DelegateIsNETConstant
    Public ReadOnly delIsNETKeyword As CParser.DelegateIsKeyWord
    Public ReadOnly delIsOmniLanguageKeyword As CParser.DelegateIsKeyWord

    ''' <summary>
    ''' Keys compare case-insensitively under the current culture, so "Total" and "TOTAL" name the
    ''' same variable.
    ''' </summary>
    Private mcolVars As SortedList(Of String, modGlobalTypes.TypeDeclInfo)

    'variables assigned to functions
    Public ReadOnly colFuncVar As SortedList(Of CExprBase, String)

    ''' <summary>
    ''' Each of these readonly fields holds one collection for the object's whole lifetime; callers
    ''' can add to a collection but cannot replace it.
    ''' </summary>
    Public ReadOnly oDeclarations As New CStatements
    Public ReadOnly oPreamble As New CStatements
    Public ReadOnly oParsed As New CStatements
    Public ReadOnly oLoop As New CStatements
    Public ReadOnly oReturnCode As New CStatements

    Public Sub New(ByVal sStartRec As String, ByVal sEndRec As String, ByVal oReturnType As System.Type, ByVal sVBAPath As String, ByVal bLinkToCustom As Boolean, ByVal oStatus As CParseStatus, ByVal delTranslate As CParser.DelegateTranslateFunctionName, ByVal delNativeArgType As CParser.DelegateGetArgType, ByVal delVBAArgType As CParser.DelegateGetArgType, ByVal delIsNETConstant As CParser.DelegateIsNETConstant, ByVal delIsNETKeyword As CParser.DelegateIsKeyWord, ByVal delIsOmniLanguageKeyword As CParser.DelegateIsKeyWord)
        Me.sStartRec = sStartRec
        Me.sEndRec = sEndRec
        Me.oReturnType = oReturnType
        Me.sVBAPath = sVBAPath
        Me.bLinkToCustom = bLinkToCustom
        Me.oStatus = oStatus
        Me.delTranslate = delTranslate
        Me.delNativeArgType = delNativeArgType
        Me.delVBAArgType = delVBAArgType
        Me.delIsNETConstant = delIsNETConstant
        Me.delIsNETKeyword = delIsNETKeyword
        Me.delIsOmniLanguageKeyword = delIsOmniLanguageKeyword
        mcolVars = New SortedList(Of String, modGlobalTypes.TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase)
        ' No comparer is passed, so keys are ordered through CExprBase.CompareTo. Two expressions
        ' of the same type whose generated code matches ignoring case are therefore the same key,
        ' and adding such a duplicate throws.
        colFuncVar = New SortedList(Of CExprBase, String)
    End Sub

    Friend ReadOnly Property colVars() As SortedList(Of String, modGlobalTypes.TypeDeclInfo)
        Get
            colVars = mcolVars
        End Get
    End Property

    ''' <summary>
    ''' Stores the caller's list itself, not a copy, so later changes through either reference are
    ''' shared, and the key comparer is whatever that list was built with.
    ''' </summary>
    Friend Sub SetVariables(ByVal colVars As SortedList(Of String, modGlobalTypes.TypeDeclInfo))
        mcolVars = colVars
    End Sub
End Class
#End If
