' Describes an owner-drawn list box. A row is either a layout item from enuOwnerDrawn (text, line
' or blank spacer) or one or two text columns with an optional font style, size, Font and colour,
' and BeginUpdate and EndUpdate wrap batches of Add calls.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("A9103B2F-D884-4F14-94A1-27182D746900")> _
Public Interface IOTListBoxOwnerDrawn
    ''' <summary>
    ''' The nested enum carries its own GUID so COM clients can refer to it as a type.
    ''' </summary>
    <Guid("E16BF958-B274-4190-A0B1-4442AF2BC0A1")> _
    Enum enuOwnerDrawn
        enuText = 0
        enuLine = 1
        enuEmpty = 2
        enuEmptyHalf = 3
    End Enum

    Sub Clear()
    Sub BeginUpdate()
    Sub EndUpdate()

    ' symbol/display
    Sub Add(ByVal nType As enuOwnerDrawn)

    ' text
    Sub Add(ByVal sText As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As System.Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As System.Drawing.Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As System.Drawing.Font, ByVal oColor As System.Drawing.Color)
End Interface
