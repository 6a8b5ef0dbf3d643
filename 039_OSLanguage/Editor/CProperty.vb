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

''' <summary>What the editor shows of a script function: short name, class, category, formula, description, field and side.</summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=True)>
Public Class CProperty
    Inherits Attribute

    Public Enum enuLongsShorts
        NONE
        Longs
        Shorts
        Both
    End Enum

    Public ReadOnly ShortName As String
    Public ReadOnly ClassName As String
    Public ReadOnly Category As String
    Public ReadOnly Formula As String
    Public ReadOnly Description As String
    Public ReadOnly Field As String
    Public ReadOnly LongsShorts As enuLongsShorts
    Public ReadOnly Extra As String
    Public ReadOnly ExcludedUsers As Enums.ExcludedUserType

    Public Sub New(ByVal sShortName As String, Optional ByVal sClassName As String = "", Optional ByVal sCategory As String = "",
                   Optional ByVal sFormula As String = "", Optional ByVal sDescription As String = "", Optional ByVal sField As String = "",
                   Optional ByVal eLongsShorts As enuLongsShorts = enuLongsShorts.NONE, Optional ByVal sExtra As String = "",
                   Optional ByVal eExcludedUsers As Enums.ExcludedUserType = 0)
        ShortName = sShortName
        ClassName = sClassName
        Category = sCategory
        Formula = sFormula
        Description = sDescription
        Field = sField
        LongsShorts = eLongsShorts
        Extra = sExtra
        ExcludedUsers = eExcludedUsers
    End Sub
End Class

Public Class Enums
    ''' <summary>Kinds of user a function is hidden from.</summary>
    <Flags>
    Public Enum ExcludedUserType
        VBALight = 1
        PowerUser = 2
    End Enum
End Class
