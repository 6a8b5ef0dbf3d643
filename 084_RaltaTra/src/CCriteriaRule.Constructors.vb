Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSUtility.modDBUtils

' The constructors of a criteria rule: a technical formula (or blank) rule, a fundamental field, a fundamental range
' and a pattern rule. A new rule is editable, viewable, deletable and clonable, on the daily timeframe.
Partial Public Class CCriteriaRule

    Public Sub New()
        InitializeRule()
    End Sub

    ''' <summary>A technical formula rule with the text given (a blank rule when it is empty).</summary>
    Public Sub New(ByVal sRuleText As String)
        InitializeRule()
        msRuleText = If(sRuleText, String.Empty)
        mnCriteriaType = CType(IIf(msRuleText.Length = 0, enuCriteriaRuleType.enuBlank, enuCriteriaRuleType.enuTechnicalFormula), enuCriteriaRuleType)
    End Sub

    Public Sub New(ByVal sRuleText As String, ByVal sDescription As String, ByVal nRuleType As enuCriteriaRuleType)
        InitializeRule()
        msRuleText = If(sRuleText, String.Empty)
        msDescription = If(sDescription, String.Empty)
        mnCriteriaType = nRuleType
    End Sub

    ''' <summary>A rule on a fundamental field (a sort on it).</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String)
        InitializeRule()
        msFieldShortName = sFieldShortName
        msFieldDisplayName = sFieldDisplayName
        msRuleText = sFieldDisplayName
        mnCriteriaType = enuCriteriaRuleType.enuFundamentalField
    End Sub

    ''' <summary>A fundamental range rule with both bounds.</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decUpperValue As Decimal, ByVal decLowerValue As Decimal, ByVal bUsePercentage As Boolean)
        InitializeRule()
        mbIsUsingPercentage = bUsePercentage
        SetRange(enuCriteriaRuleType.enuFundamentalRangeBoth, sFieldShortName, sFieldDisplayName, decLowerValue, decUpperValue)
    End Sub

    ''' <summary>A fundamental range rule with one bound: the upper one (field &lt;= value) or the lower one.</summary>
    Public Sub New(ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decValue As Decimal, ByVal bForUpperRangeOnly As Boolean, ByVal bUsePercentage As Boolean)
        InitializeRule()
        mbIsUsingPercentage = bUsePercentage
        If bForUpperRangeOnly Then
            SetRange(enuCriteriaRuleType.enuFundamentalRangeUpperOnly, sFieldShortName, sFieldDisplayName, 0, decValue)
        Else
            SetRange(enuCriteriaRuleType.enuFundamentalRangeLowerOnly, sFieldShortName, sFieldDisplayName, decValue, 0)
        End If
    End Sub

    ''' <summary>A pattern rule: direction, strength, term, bars back and the patterns' settings.</summary>
    Public Sub New(ByVal nDirection As EldeLin.CysaTro.enuMSDirection, ByVal nStrength As enuPatternPower, ByVal nTerm As EldeLin.CysaTro.enuMSTerm, ByVal nBarsBack As Short, ByVal atPatterns() As CPatternSettings)
        InitializeRule()
        mnCriteriaType = enuCriteriaRuleType.enuPattern
        mnPatternDirection = nDirection
        mnPatternStrength = nStrength
        mnPatternTerm = nTerm
        mnPatternBarsBack = nBarsBack
        matPatterns = atPatterns
    End Sub

    Private Sub InitializeRule()
        msName = String.Empty
        msRuleText = String.Empty
        msSQLText = String.Empty
        msFieldShortName = String.Empty
        msFieldDisplayName = String.Empty
        msDescription = String.Empty
        msSymbol = String.Empty
        moTimeframe = New CPeriod(enuPeriodicity.enuPeriodDaily, 1)
        mnTradingSession = enuTradingSession.enuRTH
        mbIsEditable = True
        mbIsViewable = True
        mbIsDeletable = True
        mbIsClonable = True
    End Sub

    ''' <summary>The range's values and its rule and SQL text (as CSymbolListManager.UpdateRule_Range writes them).</summary>
    Private Sub SetRange(ByVal nRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal)
        mnCriteriaType = nRuleType
        msFieldShortName = sFieldShortName
        msFieldDisplayName = sFieldDisplayName
        mdecLowerValue = decLowerValue
        mdecUpperValue = decUpperValue
        Dim sPercent As String = CStr(IIf(mbIsUsingPercentage, "%", ""))
        Select Case nRuleType
            Case enuCriteriaRuleType.enuFundamentalRangeBoth
                msSQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(CDbl(decLowerValue)), NumericToUS(CDbl(decUpperValue)))
                msRuleText = String.Format("{0} {1}{3} To {2}{3}", sFieldDisplayName, decLowerValue.ToString, decUpperValue.ToString, sPercent)
            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                msSQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(CDbl(decLowerValue)))
                msRuleText = String.Format("{0} >= {1}{2}", sFieldDisplayName, decLowerValue.ToString, sPercent)
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                msSQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(CDbl(decUpperValue)))
                msRuleText = String.Format("{0} <= {1}{2}", sFieldDisplayName, decUpperValue.ToString, sPercent)
        End Select
    End Sub

End Class
