''' <summary>
''' Holds one named formula's text and metadata, and converts that text between a one-line display
''' form and a file form that uses VB line continuations. CreateFileText builds the file content
''' from a script directive, '#Description and '#Symbol header lines, and a Return statement
''' wrapping the file form of the text. CopyTo moves content and flags onto another instance. Each
''' member runs inside a Try whose filter, FilterNativeException, decides which exceptions are
''' caught and logged; after a logged exception, the properties and the function return Nothing.
''' </summary>
Public Class CNamedFormula
    Public FilePath As String
    Public FormulaName As String
    Public FormulaText As String
    Public Description As String
    Public Symbol As String
    Public IsEditable As Boolean
    Public IsDeletable As Boolean
    Public IsClonable As Boolean
    Public IsTechnical As Boolean

    Public Sub New(ByVal sFormulaName As String)
        ' Chains to the full constructor with empty path, text, description and symbol, so all
        ' four flags still end up True.
        Me.New("", sFormulaName, "", "", "")
    End Sub

    ''' <summary>A technical formula the user may edit, delete and clone.</summary>
    Public Sub New(ByVal sFilePath As String, ByVal sFormulaName As String, ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String)
        FilePath = sFilePath
        FormulaName = sFormulaName
        FormulaText = sFormulaText
        Description = sDescription
        Symbol = sSymbol
        IsEditable = True
        IsDeletable = True
        IsClonable = True
        IsTechnical = True
    End Sub

    Public ReadOnly Property FormulaDisplayText As String
        Get
            Dim sNativeInfo As String = String.Empty
            ' Continuations (" _" plus newline) are replaced first, so "a _" & vbNewLine & "b"
            ' becomes "a b" rather than "a _ b". The leftover CR/LF pairs, lone CR, lone LF and
            ' tabs then each become one space.
            Try
                'Collapse multiline formulas into one line
                Return Replace(Replace(Replace(Replace(Replace(FormulaText, " _" & vbNewLine, " "), vbNewLine, " "), vbCr, " "), vbLf, " "), vbTab, " ")
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property FormulaFileText As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Existing continuations are stripped before " _" is added in front of every
                ' CR/LF, so "a _" & vbNewLine & "b" & vbNewLine & "c" gets exactly one " _" at
                ' each break. Lone CR or LF characters are left unchanged.
                Return Replace(Replace(FormulaText, " _" & vbNewLine, vbNewLine), vbNewLine, " _" & vbNewLine)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Function CreateFileText() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' The lines come in a fixed order: directive, description, symbol, and then the
            ' formula body after the Return keyword.
            Return CIDE.GetScriptDirective(EldeLin.enumVBAScriptType.enuNamedFormulas) & vbNewLine & _
                "'#Description: " & Description & vbNewLine & _
                "'#Symbol: " & Symbol & vbNewLine & _
                "Return " & FormulaFileText
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    Public Sub CopyTo(ByRef oNamedFormula As CNamedFormula)
        Dim sNativeInfo As String = String.Empty
        Try
            ' FilePath and FormulaName are not copied, so the target keeps its own name and file
            ' while taking this formula's text, symbol, description and flags.
            With oNamedFormula
                .FormulaText = FormulaText
                .Symbol = Symbol
                .Description = Description
                .IsEditable = IsEditable
                .IsDeletable = IsDeletable
                .IsClonable = IsClonable
                .IsTechnical = IsTechnical
            End With
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
End Class
