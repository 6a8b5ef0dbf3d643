' The suite's Editor library (named by 039_OSLanguage, 060_OSVBA, 084_RaltaTra) is not in the repo. This holds the
' attributes its callers put on the script-callable functions, which the editor reads for its lists and help; only
' the members the callers use.

''' <summary>Marks a member as a function of the script language; False keeps it out of the editor's lists.</summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False)>
Public Class COTLanguageFunctions
    Inherits Attribute

    Public ReadOnly Visible As Boolean

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal bVisible As Boolean)
        Visible = bVisible
    End Sub
End Class

''' <summary>Marks a parameter the editor does not offer.</summary>
<AttributeUsage(AttributeTargets.Parameter, AllowMultiple:=False)>
Public Class COTLangIgnore
    Inherits Attribute
End Class

''' <summary>What the editor shows of a script function: short name, class, category, parameters (or formula), description, data fields and side.</summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=True)>
Public Class CProperty
    Inherits Attribute

    Public Enum enuLongsShorts
        NONE
        Longs
        Shorts
        Both
    End Enum

    Public ReadOnly sShortName As String
    Public ReadOnly sClassName As String
    Public ReadOnly sCategory As String
    Public ReadOnly sParams As String
    Public ReadOnly sDescription As String
    Public ReadOnly sData As String
    Public ReadOnly enuLongOrShort As enuLongsShorts
    Public ReadOnly sExtra As String
    Public ReadOnly enuExcludedUserTypes As Enums.ExcludedUserType

    Public Sub New(ByVal sShortName As String, Optional ByVal sClassName As String = "", Optional ByVal sCategory As String = "",
                   Optional ByVal sParams As String = "", Optional ByVal sDescription As String = "", Optional ByVal sData As String = "",
                   Optional ByVal enuLongOrShort As enuLongsShorts = enuLongsShorts.NONE, Optional ByVal sExtra As String = "",
                   Optional ByVal enuExcludedUserTypes As Enums.ExcludedUserType = 0)
        Me.sShortName = sShortName
        Me.sClassName = sClassName
        Me.sCategory = sCategory
        Me.sParams = sParams
        Me.sDescription = sDescription
        Me.sData = sData
        Me.enuLongOrShort = enuLongOrShort
        Me.sExtra = sExtra
        Me.enuExcludedUserTypes = enuExcludedUserTypes
    End Sub
End Class

Public Class Enums
    ''' <summary>Kinds of user a function is hidden from.</summary>
    <Flags>
    Public Enum ExcludedUserType
        VBALight = 1
        PowerUser = 2
    End Enum

    ''' <summary>Who a formula builder serves; a block whose excluded user types share a bit with it is hidden.</summary>
    <Flags>
    Public Enum UserType
        Master = 0
        VBA = ExcludedUserType.VBALight
        EndUser = 4
        NormalUser = 8
    End Enum

    ''' <summary>Kinds of scan criteria rule the formula and rule editors of 084_RaltaTra edit.</summary>
    Public Enum enuCriteriaRuleType
        enuNone = 0
        enuBlank
        enuTechnicalFormula
        enuFundamentalFormula
        enuFundamentalField
        enuFundamentalRangeLowerOnly
        enuFundamentalRangeUpperOnly
        enuFundamentalRangeBoth
        enuPattern
        enuList
    End Enum
End Class
