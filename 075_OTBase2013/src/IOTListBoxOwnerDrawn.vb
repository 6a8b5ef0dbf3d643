' Declares an owner-drawn list box that can be cleared, filled through six Add overloads and
' bracketed by BeginUpdate and EndUpdate. A row is a single string, a pair of strings with
' optional font and color, or an enuOwnerDrawn marker row.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

<Guid("C6E46219-A9BB-48FC-AF0C-2182D6B73DAD")> Public Interface IOTListBoxOwnerDrawn

#Region "Methods"
    Sub Clear()
    Sub BeginUpdate()
    Sub EndUpdate()

    Sub Add(ByVal nType As enuOwnerDrawn)
    Sub Add(ByVal sText As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String)

    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As FontStyle, ByVal oColor As Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As FontStyle, ByVal fFontSize As Single, ByVal oColor As Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As Font, ByVal oColor As Color)
#End Region

    ''' <summary>
    ''' The values are explicit, so a caller that passes 1 to Add(nType) gets enuLine. Renumbering
    ''' them changes what already-compiled callers send.
    ''' </summary>
    <Guid("59ECBF76-F0EF-4EAC-8BE7-99172D5CE855")> Enum enuOwnerDrawn
        enuText = 0
        enuLine = 1
        enuEmpty = 2
        enuEmptyHalf = 3
    End Enum

End Interface
