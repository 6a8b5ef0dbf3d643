' Wraps a compiled, parameterless script function that returns a Boolean and is identified by a
' unique ID, for use as a technical formula. The constructor registers the object for compile
' notifications and resolves the delegate, and every compile other than enuCompileInvalid resolves
' it again. Evaluate pushes the data context for a record range, calls the function, folds in the
' script failure flag and pops the context afterwards.
Imports EldeLin
Imports OSLanguage
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Public Class CVBATechnicalFormula
    Inherits CTechnicalFormulaBase
    Implements ICompileNotification

#Region " Private Definitions "
    ''' <summary>
    ''' The script function takes no arguments and returns True or False.
    ''' </summary>
    Private Delegate Function DelegateTechnicalFormula() As Boolean
    Private mdelTechnicalFormula As DelegateTechnicalFormula
    Private msUniqueId As String
#End Region

    Private Shared mnNumObjects As Integer
    Private msCompileKey As String
    Private moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>The technical formula compiled under sUniqueId; it takes no parameters.</summary>
    Public Sub New(ByVal sUniqueId As String)
        ' The shared counter gives each instance its own notification key; the second instance,
        ' for example, gets CVBATechnicalFormula_2.
        mnNumObjects += 1 : msCompileKey = "CVBATechnicalFormula_" & mnNumObjects.ToString()
        msUniqueId = sUniqueId
        ' Empty signature, set before GetDelegate uses it.
        matParamType = New Type() {}
        CIDE.GetInstance().AddCompileNotification(Me)
        GetDelegate()
    End Sub

    ''' <summary>
    ''' Unregisters so the IDE stops refreshing this object; the delegate itself is kept.
    ''' </summary>
    Public Sub Dispose()
        Dim sNativeInfo As String = String.Empty
        Try
            goIDE.RemoveCompileNotification(Me)
            Me.msCompileKey = ""
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the delegate again after any compile that is not enuCompileInvalid.
    ''' </summary>
    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        If nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid Then
            Call GetDelegate()
        End If
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Key = Me.msCompileKey
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If Me.moStackTrace Is Nothing Then
            StackTrace = "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        Else
            StackTrace = Me.moStackTrace.ToString()
        End If
    End Function

#Region " Specific Compiler Integration "
    Private Const msPROCSTOP As String = "Public Function _TechnicalFormula() As Boolean"
    Private Const msPARAMID As String = ""

    Private matParamType As Type()

    Private Shared ReadOnly moReturnType As Type = GetType(Boolean)

    ''' <summary>
    ''' For a unique ID F1, this yields "Public Function F1() As Boolean" with empty parameter text
    ''' and a Boolean return type.
    ''' </summary>
    Friend Shared Sub GetProcInfo( _
            ByVal sFileName As String, _
            ByRef sDelegateDeclaration As String, _
            ByRef sParamID As String, _
            ByRef oReturnType As Type)

        sDelegateDeclaration = msPROCSTOP.Replace("_TechnicalFormula", sFileName)
        sParamID = msPARAMID
        oReturnType = moReturnType
    End Sub

#End Region

    Private Sub GetDelegate()
        ' Looks up the function named by the unique ID in module "_mod" plus that ID; the result
        ' may be Nothing, which Evaluate and Compiled test for.
        Me.mdelTechnicalFormula = CType(goIDE.GetDelegate("_mod" & Me.msUniqueId, Me.msUniqueId, GetType(DelegateTechnicalFormula), Me.matParamType, moReturnType), DelegateTechnicalFormula)
    End Sub

    ''' <summary>
    ''' Returns False without running anything when no delegate is compiled or no data is given.
    ''' </summary>
    Public Overloads Overrides Function Evaluate( _
            ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CIndicatorLibBase, _
            ByRef bVBAErrors As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try
            If Me.mdelTechnicalFormula Is Nothing Then Return False
            If oDP Is Nothing Then Return False

            Call _PushObjects(enumVBAScriptType.enuTechFormula, oDP, nStartRec, nEndRec)
            Dim bResult As Boolean
            Try
                bResult = Me.mdelTechnicalFormula()
                bVBAErrors = _GetVBAFailure()

                ' A True result counts only if the script runtime reported no failure, so True
                ' with bVBAErrors True gives False.
                bResult = bResult And (Not bVBAErrors)
            Catch oExc As Exception
                goIDE.AddRuntimeError(oDP.Symbol, Me.msUniqueId, oExc)

                Return False
            Finally
                Call _PopObjects()
            End Try
            Evaluate = bResult
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the delegate has been resolved.
    ''' </summary>
    Public ReadOnly Property Compiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Compiled = (Me.mdelTechnicalFormula IsNot Nothing)
            Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
End Class
