' Holds one screening criteria rule as a COM-visible object: its name, rule text, SQL condition,
' the field and bounds it tests, its timeframe and trading session, pattern settings, and flags
' for what may be done with it. Most state sits in private fields behind properties, and the rule
' type stored in mnCriteriaType decides how the class behaves. SQLText either returns the stored
' condition or builds one on demand from the symbol list manager's data points when percentage
' mode is on. CopyTo duplicates a rule into another instance, and Script serialises it to an XML
' fragment whose layout depends on the rule type.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

Imports EldeLin
Imports OSUtility
Imports OSUtility.modDBUtils
Imports EldeLin.CysaTro
Imports EldeLin.modOTError
Imports OSUtility.CPeriod

<ComClass("21D40637-D21D-429D-8927-7374B6DF029E", "C1035200-61C7-486C-886D-EB9103D72FED", "1BDFF12E-D98B-41E6-B970-99DF347564AB")> _
Partial Public Class CCriteriaRule


    Private msName As String
    Private msRuleText As String
    ''' <summary>
    ''' Stored SQL condition, returned by SQLText unless the rule is a non-technical rule in
    ''' percentage mode, in which case a fresh condition is built each time instead.
    ''' </summary>
    Private msSQLText As String
    Private msFieldShortName As String
    Private msFieldDisplayName As String
    Private msDescription As String
    Private msSymbol As String
    ''' <summary>
    ''' Timeframe is read without a null check by CopyTo and Script, so both expect it to have been
    ''' assigned before they run.
    ''' </summary>
    Private moTimeframe As CPeriod
    Private mbUseCurrentSessionOnly As Boolean
    Private mnTradingSession As EldeLin.enuTradingSession
    ''' <summary>
    ''' Range bounds; with percentage mode on they are not compared directly but are first mapped
    ''' through GetDataPointValue against the field's data points.
    ''' </summary>
    Private mdecUpperValue As Decimal
    Private mdecLowerValue As Decimal
    Private mnSymbolCount As Integer

    ''' <summary>
    ''' The rule type drives IsTechnicalRule, IsFundamentalRule, IsBlankRule, the SQLText path, the
    ''' dynamic SQL shape and the XML layout in Script.
    ''' </summary>
    Private mnCriteriaType As enuCriteriaRuleType
    ''' <summary>
    ''' A second rule type value that this class only stores and copies in CopyTo; nothing here
    ''' reads it to decide behaviour.
    ''' </summary>
    Private mnCriteriaTypeTemp As enuCriteriaRuleType

    Private mnPatternDirection As enuMSDirection
    Private mnPatternStrength As EldeLin.enuPatternPower
    Private mnPatternTerm As enuMSTerm
    Private mnPatternBarsBack As Short

    ''' <summary>
    ''' Pattern list written out by Script only for pattern rules; the property hands out this array
    ''' itself rather than a copy.
    ''' </summary>
    Private matPatterns() As CPatternSettings

    ''' <summary>
    ''' Permission flags are plain stored values; this class only stores them and copies them in
    ''' CopyTo.
    ''' </summary>
    Private mbIsDeletable As Boolean
    Private mbIsEditable As Boolean
    Private mbIsViewable As Boolean
    Private mbIsClonable As Boolean

    ''' <summary>
    ''' Percentage mode; read by SQLText to choose between the stored and the generated condition,
    ''' and written by Script as usePercent for range rules.
    ''' </summary>
    Private mbIsUsingPercentage As Boolean

    ''' <summary>
    ''' Four-value overload for a two-sided range: it forwards both bounds to the five-argument
    ''' constructor with False as the last argument.
    ''' </summary>
    Public Sub New(ByVal sFieldShortName As String, _
                   ByVal sFieldDisplayName As String, _
                   ByVal decUpperValue As Decimal, _
                   ByVal decLowerValue As Decimal)
        Me.New(sFieldShortName, sFieldDisplayName, decUpperValue, decLowerValue, False)

        Dim sNativeInfo As String = String.Empty
    End Sub

    ''' <summary>
    ''' Single-value overload: the value and the bForUpperRangeOnly choice go to the five-argument
    ''' constructor, again with False appended.
    ''' </summary>
    Public Sub New(ByVal sFieldShortName As String, _
                   ByVal sFieldDisplayName As String, _
                   ByVal decValue As Decimal, _
                   ByVal bForUpperRangeOnly As Boolean)

        Me.New(sFieldShortName, sFieldDisplayName, decValue, bForUpperRangeOnly, False)

        Dim sNativeInfo As String = String.Empty
    End Sub

    Public Property Name() As String

        Get

            Dim sNativeInfo As String = String.Empty

            ' Every getter follows this shape: the read sits in a Try whose Catch filter calls
            ' FilterNativeException while the exception is still live, because
            ' Marshal.GetExceptionPointers only yields data during filter evaluation.
            Try
                Name = msName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' When the filter accepts the exception it is logged and swallowed, so the getter
                ' returns the type's default value (Nothing, 0 or False) instead of throwing.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal sName As String)

            msName = sName

        End Set

    End Property

    Public ReadOnly Property IsNamed() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' True only for a name of at least one character; an empty string gives False.
                IsNamed = (Name.Length > 0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Property RuleText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                RuleText = msRuleText
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msRuleText = value

        End Set

    End Property

    ''' <summary>
    ''' The getter ignores msSQLText whenever the rule is not technical and IsUsingPercentage is
    ''' set, so setting SQLText has no visible effect in that mode.
    ''' </summary>
    Public Property SQLText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                If Not IsTechnicalRule AndAlso _
                   IsUsingPercentage Then

                    ' The condition is rebuilt on every read, so it follows the symbol list
                    ' manager's current data rather than values captured when the rule was made.
                    Return CreateDynamicSQLText()

                End If

                ' Every other case, including technical rules with percentage mode set, returns
                ' the stored text as is.
                SQLText = msSQLText
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msSQLText = value

        End Set

    End Property

    Public ReadOnly Property RuleDisplayText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Flattens multi-line rule text for one-line display, e.g. "A > 1" CRLF "AND B <
                ' 2" becomes "A > 1 AND B < 2"; an unset msRuleText makes Replace throw, which is
                ' handled as in the other getters.
                RuleDisplayText = msRuleText.Replace(vbCrLf, " ")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Property Symbol() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msSymbol = value

        End Set

    End Property

    Public Property Timeframe() As CPeriod

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Timeframe = moTimeframe
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As CPeriod)

            moTimeframe = value

        End Set

    End Property

    Public Property UseCurrentSessionOnly() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                UseCurrentSessionOnly = mbUseCurrentSessionOnly
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbUseCurrentSessionOnly = value

        End Set

    End Property

    Public Property TradingSession() As EldeLin.enuTradingSession

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                TradingSession = mnTradingSession
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As EldeLin.enuTradingSession)

            mnTradingSession = value

        End Set

    End Property

    Public ReadOnly Property TradingSessionDisplay() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Pre- and post-market win over UseCurrentSessionOnly; the flag only matters for
                ' any other session value.
                Select Case mnTradingSession

                    Case EldeLin.enuTradingSession.enuPreMarket

                        Return "PreMarket"

                    Case EldeLin.enuTradingSession.enuPostMarket

                        Return "PostMarket"

                    Case Else

                        ' E.g. a regular session with the flag set shows "CurrentOnly", without it
                        ' "Regular".
                        If mbUseCurrentSessionOnly Then
                            Return "CurrentOnly"
                        End If

                        Return "Regular"

                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property SymbolDisplay() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' An empty symbol is shown as "Current"; IIf evaluates both branches and returns
                ' Object, which Option Strict Off lets convert implicitly to String.
                SymbolDisplay = IIf(msSymbol.Length > 0, msSymbol, "Current")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Property SymbolCount() As Integer

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                SymbolCount = mnSymbolCount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Integer)

            mnSymbolCount = value

        End Set

    End Property

    Public ReadOnly Property SymbolCountText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Plain decimal text of the count, e.g. 250 gives "250".
                SymbolCountText = Convert.ToString(mnSymbolCount)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Property CriteriaRuleType() As enuCriteriaRuleType

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                CriteriaRuleType = mnCriteriaType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As enuCriteriaRuleType)

            mnCriteriaType = value

        End Set

    End Property

    ''' <summary>
    ''' Kept separate from CriteriaRuleType and never consulted by the type checks below.
    ''' </summary>
    Public Property CriteriaRuleTypeTemp() As enuCriteriaRuleType

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                CriteriaRuleTypeTemp = mnCriteriaTypeTemp
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As enuCriteriaRuleType)

            mnCriteriaTypeTemp = value

        End Set

    End Property

    Public Property IsUsingPercentage() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                IsUsingPercentage = mbIsUsingPercentage
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbIsUsingPercentage = value

        End Set

    End Property

    Public ReadOnly Property IsTechnicalRule() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Only the technical formula type counts; SQLText relies on this to keep technical
                ' rules on the stored condition.
                IsTechnicalRule = (CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property IsFundamentalRule() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Only the three range types count; enuFundamentalField and enuFundamentalFormula
                ' return False here even though Script treats them as fundamental kinds.
                IsFundamentalRule = _
                    CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth OrElse _
                    CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly OrElse _
                    CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property IsBlankRule() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Blank rules have no type-specific content in Script beyond the common
                ' attributes.
                IsBlankRule = CriteriaRuleType = enuCriteriaRuleType.enuBlank
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Property FieldShortName() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                FieldShortName = msFieldShortName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msFieldShortName = value

        End Set

    End Property

    Public Property FieldDisplayName() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                FieldDisplayName = msFieldDisplayName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msFieldDisplayName = value

        End Set

    End Property

    Public Property Description() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Description = msDescription
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As String)

            msDescription = value

        End Set

    End Property

    Public Property PatternDirection() As enuMSDirection

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                PatternDirection = mnPatternDirection
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As enuMSDirection)

            mnPatternDirection = value

        End Set

    End Property

    Public Property PatternStrength() As enuPatternPower

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                PatternStrength = mnPatternStrength
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As enuPatternPower)

            mnPatternStrength = value

        End Set

    End Property

    Public Property PatternTerm() As enuMSTerm

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                PatternTerm = mnPatternTerm
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As enuMSTerm)

            mnPatternTerm = value

        End Set

    End Property

    Public Property PatternBarsBack() As Short

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                PatternBarsBack = mnPatternBarsBack
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Short)

            mnPatternBarsBack = value

        End Set

    End Property

    Public Property Patterns() As CPatternSettings()

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                ' Returns the live array, so changes a caller makes to its elements or slots are
                ' seen by this rule; CopyTo is the path that gives another rule its own array.
                Patterns = matPatterns
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value() As CPatternSettings)

            matPatterns = value

        End Set

    End Property

    Public Property UpperValue() As Decimal

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                UpperValue = mdecUpperValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Decimal)

            mdecUpperValue = value

        End Set

    End Property

    Public Property LowerValue() As Decimal

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                LowerValue = mdecLowerValue
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Decimal)

            mdecLowerValue = value

        End Set

    End Property

    Public Property IsEditable() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                IsEditable = mbIsEditable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbIsEditable = value

        End Set

    End Property

    Public Property IsViewable() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                IsViewable = mbIsViewable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbIsViewable = value

        End Set

    End Property

    Public Property IsDeletable() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                IsDeletable = mbIsDeletable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbIsDeletable = value

        End Set

    End Property

    Public Property IsClonable() As Boolean

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                IsClonable = mbIsClonable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal value As Boolean)

            mbIsClonable = value

        End Set

    End Property

    ''' <summary>
    ''' Copies every setting of this rule into oCriteriaRule, with the name copied only when
    ''' bIncludeName is True so a duplicate can keep or receive a different name.
    ''' </summary>
    Public Sub CopyTo(ByVal oCriteriaRule As CCriteriaRule, ByVal bIncludeName As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            With oCriteriaRule
                If bIncludeName Then .Name = Name
                ' Writes the target's private field directly; the same class may reach another
                ' instance's private members.
                .msRuleText = RuleText
                ' Goes through the SQLText getter, so in percentage mode the target's stored
                ' condition becomes the condition generated right now, not this rule's raw
                ' msSQLText.
                .SQLText = SQLText
                .SymbolCount = SymbolCount
                .UpperValue = UpperValue
                .LowerValue = LowerValue
                .CriteriaRuleType = CriteriaRuleType
                .CriteriaRuleTypeTemp = CriteriaRuleTypeTemp
                .Description = Description
                .FieldDisplayName = FieldDisplayName
                .FieldShortName = FieldShortName
                .IsClonable = IsClonable
                .IsDeletable = IsDeletable
                .IsEditable = IsEditable
                .IsViewable = IsViewable
                .IsUsingPercentage = IsUsingPercentage
                .Symbol = Symbol
                ' Builds a new CPeriod from Periodicity and Compression so the target does not
                ' share this rule's Timeframe instance.
                .Timeframe = New CPeriod(Timeframe.Periodicity, Timeframe.Compression)
                .TradingSession = TradingSession
                .UseCurrentSessionOnly = UseCurrentSessionOnly

                .PatternDirection = mnPatternDirection
                .PatternStrength = mnPatternStrength
                .PatternBarsBack = mnPatternBarsBack
                .PatternTerm = mnPatternTerm

                Dim atemp() As CPatternSettings
                ' The target gets a new array of the same length, filled with Array.CopyTo, so
                ' resizing or replacing slots in one rule's array leaves the other alone.
                If Not matPatterns Is Nothing Then
                    ReDim atemp(matPatterns.Length - 1)
                    matPatterns.CopyTo(atemp, 0)
                Else
                    ' With no patterns the target receives a zero-length array rather than
                    ' Nothing, e.g. Length is 0.
                    ReDim atemp(-1)
                End If

                .Patterns = atemp

            End With
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' If any step fails and the filter accepts, the properties set before the failure stay
            ' on the target, leaving it partly copied.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a range condition from the percentage-style bounds: each bound is passed with the
    ''' field's data points to GetDataPointValue, and the returned numbers become the limits in SQL
    ''' text.
    ''' </summary>
    Private Function CreateDynamicSQLText() As String

        Dim adblTemp() As Double
        Dim dbl1 As Double
        Dim dbl2 As Double
        Dim s As String
        s = ""

        'Get the field data points for the symbol list.
        Dim oSymbolManager As CSymbolListManager
        ' Uses the shared goSymbolListManager; the data points it fills into adblTemp are the
        ' basis for converting both bounds.
        oSymbolManager = goSymbolListManager
        If oSymbolManager.GetFieldDataPoints(adblTemp, FieldShortName) = False Then
            ' When the data points cannot be got, the literal text False is returned as the whole
            ' condition instead of a range test.
            Return "False"
        End If

        'Convert the %-formula to a number and create the SQLText dynamically.
        Select Case CriteriaRuleType
            ' E.g. field "PE" with bounds mapping to 5 and 20 gives "[PE] >= 5 AND [PE] <= 20 AND
            ' [PE] IS NOT NULL"; every range form also excludes NULL values.
            Case enuCriteriaRuleType.enuFundamentalRangeBoth
                dbl2 = oSymbolManager.GetDataPointValue(adblTemp, UpperValue)
                dbl1 = oSymbolManager.GetDataPointValue(adblTemp, LowerValue)
                s = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", FieldShortName, NumericToUS(dbl1), NumericToUS(dbl2))

            ' Upper-only rules test just the ceiling, e.g. "[PE] <= 20 AND [PE] IS NOT NULL".
            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                dbl2 = oSymbolManager.GetDataPointValue(adblTemp, UpperValue)
                s = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", FieldShortName, NumericToUS(dbl2))

            ' Lower-only rules test just the floor, e.g. "[PE] >= 5 AND [PE] IS NOT NULL".
            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                dbl1 = oSymbolManager.GetDataPointValue(adblTemp, LowerValue)
                s = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", FieldShortName, NumericToUS(dbl1))

        End Select
        ' Any other rule type matches no case and leaves s as the empty string, which is what the
        ' caller receives.
        oSymbolManager = Nothing

        CreateDynamicSQLText = s

    End Function

    ''' <summary>
    ''' Serialises the rule to one CriteriaRule XML element: common attributes first, then
    ''' type-specific attributes, then text or child elements; no XML declaration is written because
    ''' WriteStartDocument is never called.
    ''' </summary>
    Public ReadOnly Property Script() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try
                Dim ms As New MemoryStream
                ' Output goes to a memory stream encoded as UTF-8 and is read back as a string at
                ' the end.
                Dim xw As New XmlTextWriter(ms, Encoding.UTF8)

                With xw
                    ' All attributes must be written before any WriteString or child element,
                    ' since XmlTextWriter cannot add attributes once the element has content; new
                    ' attributes belong above the type-specific text.
                    .WriteStartElement("CriteriaRule")
                    .WriteAttributeString("name", Name)
                    ' The type is stored as its numeric value, so renumbering enuCriteriaRuleType
                    ' would change the meaning of saved scripts.
                    .WriteAttributeString("type", NumericToUS(mnCriteriaType))
                    .WriteAttributeString("count", NumericToUS(mnSymbolCount))
                    .WriteAttributeString("desc", Description)
                    .WriteAttributeString("symbol", Symbol)

                    .WriteAttributeString("periodicity", NumericToUS(Timeframe.Periodicity))
                    .WriteAttributeString("compression", NumericToUS(Timeframe.Compression))
                    ' The session-only flag is written as 1 or 0, and the trading session as its
                    ' integer value.
                    .WriteAttributeString("currentSessionOnly", TIIf(mbUseCurrentSessionOnly, 1, 0).ToString())
                    .WriteAttributeString("tradingSession", CInt(mnTradingSession).ToString())

                    Select Case CriteriaRuleType
                        Case enuCriteriaRuleType.enuFundamentalFormula
                            ' Formula rules carry their rule text as the element's text content
                            ' and no field attributes.
                            .WriteString(msRuleText)
                        Case enuCriteriaRuleType.enuTechnicalFormula
                            .WriteString(msRuleText)

                        Case enuCriteriaRuleType.enuFundamentalField
                            ' Field rules store the field names only; they write no rule text.
                            .WriteAttributeString("field", FieldShortName)
                            .WriteAttributeString("fieldDisplay", FieldDisplayName)

                        Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly, _
                            enuCriteriaRuleType.enuFundamentalRangeLowerOnly, _
                            enuCriteriaRuleType.enuFundamentalRangeBoth

                            .WriteAttributeString("field", FieldShortName)
                            .WriteAttributeString("fieldDisplay", FieldDisplayName)
                            ' Range rules write usePercent as "1" or "0" from IsUsingPercentage,
                            ' then only the bounds their type uses.
                            .WriteAttributeString("usePercent", TIIf(IsUsingPercentage, "1", "0"))

                            ' E.g. an upper-only rule with bound 90 gets upperValue="90" and no
                            ' lowerValue attribute.
                            Select Case CriteriaRuleType
                                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                                    .WriteAttributeString("upperValue", NumericToUS(UpperValue))
                                    .WriteAttributeString("lowerValue", NumericToUS(LowerValue))
                                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                                    .WriteAttributeString("upperValue", NumericToUS(UpperValue))
                                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                                    .WriteAttributeString("lowerValue", NumericToUS(LowerValue))
                            End Select

                            ' The rule text follows the bound attributes, which keeps every
                            ' attribute ahead of the element content.
                            .WriteString(msRuleText)

                        Case enuCriteriaRuleType.enuPattern

                            ' Pattern rules write their four settings as numeric attributes before
                            ' opening the Patterns child, which would close off further attributes
                            ' on CriteriaRule.
                            .WriteAttributeString("direction", NumericToUS(PatternDirection))
                            .WriteAttributeString("term", NumericToUS(PatternTerm))
                            .WriteAttributeString("strength", NumericToUS(PatternStrength))
                            .WriteAttributeString("barsBack", NumericToUS(PatternBarsBack))

                            .WriteStartElement("Patterns")
                            ' Each pattern becomes a Pattern element holding its name and id, with
                            ' one SubPattern child per entry of its colSubPatterns values, in that
                            ' collection's order.
                            For nCount As Integer = 0 To matPatterns.Length - 1
                                .WriteStartElement("Pattern")
                                .WriteAttributeString("name", matPatterns(nCount).sName)
                                .WriteAttributeString("id", NumericToUS(matPatterns(nCount).nId))
                                For Each oSubPatternSettings As CSubPatternSettings In matPatterns(nCount).colSubPatterns.Values
                                    .WriteStartElement("SubPattern")
                                    .WriteAttributeString("name", oSubPatternSettings.Name)
                                    .WriteAttributeString("id", NumericToUS(oSubPatternSettings.Id))
                                    .WriteEndElement()
                                Next
                                .WriteEndElement()

                            Next
                            .WriteEndElement()

                        ' Blank rules write only the common attributes, giving an empty
                        ' CriteriaRule element.
                        Case enuCriteriaRuleType.enuBlank
                    End Select

                    .WriteEndElement()
                End With

                ' Flush pushes the writer's buffered output into the memory stream; without it the
                ' read below could miss the tail of the XML.
                xw.Flush()
                Dim sr As New IO.StreamReader(ms)
                ' Rewinds to the start before reading, since writing left the position at the end;
                ' the reader has not read yet, so creating it earlier is harmless.
                ms.Seek(0, IO.SeekOrigin.Begin)
                Dim sXML As String = sr.ReadToEnd

                ' Closing the writer happens only after the text is captured, because closing it
                ' also closes the underlying memory stream.
                xw.Close()

                Script = sXML
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' On a filtered failure the partial XML is discarded and Script returns Nothing.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

End Class
