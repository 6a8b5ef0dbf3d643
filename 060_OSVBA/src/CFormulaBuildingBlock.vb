Imports System.Reflection

''' <summary>
''' One entry of the formula builder: a price series, operator, script function or named formula, and the text
''' it inserts into a formula.
''' </summary>
Public Class CFormulaBuildingBlock
    Private ReadOnly msCategory As String
    Private ReadOnly msLongName As String
    Private ReadOnly msShortName As String
    Private ReadOnly msLongFormula As String
    Private ReadOnly msShortFormula As String
    Private ReadOnly menuLongOrShort As Editor.CProperty.enuLongsShorts
    Private ReadOnly msDefaultParams As String
    Private ReadOnly msDataParams As String
    Private ReadOnly mbUseShortnameOnly As Boolean
    Private ReadOnly msCodeBehind As String
    Private ReadOnly menuMemberType As MemberTypes

    ''' <summary>The user types the block is hidden from (a bit mask).</summary>
    Public enuExcludedUserTypes As Editor.Enums.ExcludedUserType

    Public Sub New(ByVal sCategory As String, ByVal sLongName As String, ByVal sShortName As String, ByVal sLongFormula As String,
                   ByVal sShortFormula As String, ByVal enuLongOrShort As Editor.CProperty.enuLongsShorts, ByVal sDefaultParams As String,
                   ByVal sDataParams As String, ByVal bUseShortnameOnly As Boolean, ByVal sCodeBehind As String, ByVal enuMemberType As MemberTypes)
        msCategory = sCategory
        msLongName = sLongName
        msShortName = sShortName
        msLongFormula = sLongFormula
        msShortFormula = sShortFormula
        menuLongOrShort = enuLongOrShort
        msDefaultParams = If(sDefaultParams, "")
        msDataParams = If(sDataParams, "")
        mbUseShortnameOnly = bUseShortnameOnly
        msCodeBehind = If(sCodeBehind, "")
        menuMemberType = enuMemberType
    End Sub

    Public ReadOnly Property Category() As String
        Get
            Return msCategory
        End Get
    End Property

    Public ReadOnly Property LongName() As String
        Get
            Return msLongName
        End Get
    End Property

    Public ReadOnly Property ShortName() As String
        Get
            Return msShortName
        End Get
    End Property

    ''' <summary>
    ''' The text the block inserts: its long or short formula (a block that uses its short name only always gives the
    ''' short one), or its code when bCodeOnly and it has code behind it. A function takes its arguments in
    ''' parentheses: with bParams its default parameters, and with bDataParams its data arguments after them.
    ''' </summary>
    Public Function GetBlockText(ByVal bLongNames As Boolean, ByVal bParams As Boolean, ByVal bCodeOnly As Boolean, ByVal bDataParams As Boolean) As String
        If bCodeOnly AndAlso msCodeBehind.Length > 0 Then Return msCodeBehind

        Dim sText As String = If(bLongNames AndAlso Not mbUseShortnameOnly, msLongFormula, msShortFormula)
        If menuMemberType <> MemberTypes.Method Then Return sText

        Dim sArgs As String = ""
        If bParams Then sArgs = msDefaultParams
        If bDataParams AndAlso msDataParams.Length > 0 Then
            sArgs &= If(sArgs.Length > 0, ",", "") & msDataParams
        End If
        Return sText & "(" & sArgs & ")"
    End Function
End Class
