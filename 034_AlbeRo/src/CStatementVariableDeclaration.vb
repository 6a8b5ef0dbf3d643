''' <summary>
''' Emits one Dim or Const declaration line from a name, a .NET Type, an optional array size text
''' and an optional initializer expression. The shorter constructors chain to the full one with the
''' defaults Dim, no initializer and an empty size. MakeArrayType can later turn the stored type
''' into its array type. GenerateCode pads the name part to a fixed column before the As clause and
''' reports a single source line number.
''' </summary>
Friend Class CStatementVariableDeclaration : Inherits CStatementBase
  ' This class handles all variable declarations at the start of a function or module

  Public Enum enuAccess
    enuDim
    enuConst
  End Enum

  Private mnAccess As enuAccess
  Private msVariableName As String
  Private moType As Type
  Private moInitExpr As CExprBase
  ''' <summary>
  ''' Text placed between the parentheses for array types. It is inserted verbatim, so an empty
  ''' value yields "name()".
  ''' </summary>
  Private msArraySize As String = ""

  Public Sub New(sVariableName As String, oType As Type)
    Me.New(sVariableName, oType, enuAccess.enuDim, Nothing)
  End Sub

  Public Sub New(sVariableName As String, oType As Type, nAccess As enuAccess)
    Me.New(sVariableName, oType, nAccess, Nothing)
  End Sub

  Public Sub New(sVariableName As String, oType As Type, nAccess As enuAccess, oInitExpr As CExprBase)
    Me.New(sVariableName, oType, nAccess, oInitExpr, "")
  End Sub

  Public Sub New(sVariableName As String,
                 oType As Type,
                 nAccess As enuAccess,
                 oInitExpr As CExprBase,
                 sArraySize As String)
    mnAccess = nAccess
    msVariableName = sVariableName
    moType = oType
    moInitExpr = oInitExpr
    msArraySize = sArraySize
  End Sub

  Public Overrides Function Clone() As CExprBase
    Dim oRetVal As CExprBase
    If moInitExpr Is Nothing Then
      oRetVal = New CStatementVariableDeclaration(msVariableName, moType, mnAccess, Nothing, msArraySize)
    Else
      oRetVal = New CStatementVariableDeclaration(msVariableName, moType, mnAccess, moInitExpr.Clone(), msArraySize)
    End If
    InternalClone(oRetVal)
    Return oRetVal
  End Function

  Public Overrides Function GenerateCode(nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    ' A declaration always produces exactly one line, so a one-element array holds its number.
    ReDim anSourceLineNumbers(0)
    anSourceLineNumbers(0) = SourceLineNumber
    Dim sRetVal As String = GetIndentation(nIndent)

    ' Start with the dim/const
    Select Case mnAccess
      Case enuAccess.enuDim : sRetVal &= "Dim "
      Case enuAccess.enuConst : sRetVal &= "Const "
      Case Else : sRetVal = sRetVal & ""
    End Select

    ' Add in the variable name
    sRetVal &= msVariableName

    ' Add in any static array size
    If moType.IsArray Then
      sRetVal = sRetVal & "(" & msArraySize & ")"
    End If
    ' Pads to 48 characters so the As clauses line up; longer text is not cut, and the As clause
    ' follows it directly.
    sRetVal = sRetVal.PadRight(48)

    ' Add the as type
    If moType.FullName.EndsWith("[]") Then
      sRetVal = sRetVal & " As " & moType.Name.Substring(0, moType.Name.Length - 2)
    Else
      sRetVal = sRetVal & " As " & moType.Name
    End If

    ' Add in any initialization
    If Not moInitExpr Is Nothing Then
      sRetVal = sRetVal & " = " & moInitExpr.GenerateCode()
    End If

    ' The inherited Comment text is appended after any initializer, ahead of the line break.
    Return sRetVal & Comment & vbCrLf
  End Function

  Public Overrides Property TopExpressions() As CExprBase()
    Get
      If moInitExpr Is Nothing Then
        Return New CExprBase() {}
      Else
        Return New CExprBase() {moInitExpr}
      End If
    End Get
    Set(value() As CExprBase)
      ' The initializer is replaced only when one already exists, mirroring the getter's empty
      ' array for declarations without an initializer.
      If Not moInitExpr Is Nothing Then
        moInitExpr = value(0)
      End If
    End Set
  End Property

  Public Overrides ReadOnly Property Expressions() As CExprBase()
    Get
      Dim aoExpr(-1) As CExprBase
      If Not moInitExpr Is Nothing Then
        AddExpressions(aoExpr, moInitExpr)
        AddExpressions(aoExpr, moInitExpr.Expressions)
      End If
      Return aoExpr
    End Get
  End Property

  Public ReadOnly Property VariableName() As String
    Get
      Return msVariableName
    End Get
  End Property

  Public ReadOnly Property IsBeingInitialized() As Boolean
    Get
      Return Not moInitExpr Is Nothing
    End Get
  End Property

  Public ReadOnly Property IsConstant() As Boolean
    Get
      Return mnAccess = enuAccess.enuConst
    End Get
  End Property

  Public Sub MakeArrayType()
    moType = moType.MakeArrayType()
  End Sub

  ''' <summary>
  ''' Besides making the type an array and storing its size, this detaches the initializer and
  ''' returns it (possibly Nothing), leaving the declaration without one.
  ''' </summary>
  Public Function MakeArrayType(sArraySize As String) As CExprBase
    Dim oRetVal As CExprBase
    moType = moType.MakeArrayType()
    msArraySize = sArraySize
    oRetVal = moInitExpr
    moInitExpr = Nothing
    Return oRetVal
  End Function

  Public ReadOnly Property VariableType() As Type
    Get
      Return moType
    End Get
  End Property

End Class
