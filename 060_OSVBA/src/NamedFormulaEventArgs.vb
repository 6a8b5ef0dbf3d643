' Event data carrying a CNamedFormula and its previous name; OldName is an empty string when the
' caller omits it.
Imports EldeLin

Public Class NamedFormulaEventArgs : Inherits EventArgs

    Public NamedFormula As CNamedFormula
    Public OldName As String

    Public Sub New(ByVal oNamedFormula As CNamedFormula, Optional ByVal sOldName As String = "")
        NamedFormula = oNamedFormula
        OldName = sOldName
    End Sub

End Class
