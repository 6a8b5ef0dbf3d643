''' <summary>
''' The host's easy-setup manager (goEasySetupManager). The host stand-in defines no easy setups: the list is empty, no
''' setup is found by name and there is nothing to edit or draw. Members the plug-ins never call fail.
''' </summary>
Public Class CHostSetups
    Implements IEasySetupManager

    Public Property DefaultSetup() As String = "" Implements IEasySetupManager.DefaultSetup
    Public Property GlobalDefaultSetup() As String = "" Implements IEasySetupManager.GlobalDefaultSetup
    Public Property UseDefaultSetupWhenNoSignal() As Boolean Implements IEasySetupManager.UseDefaultSetupWhenNoSignal

    Public ReadOnly Property NumSquaresDefined() As Integer Implements IEasySetupManager.NumSquaresDefined
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Setups() As IList(Of IEasySetup) Implements IEasySetupManager.Setups
        Get
            Return New List(Of IEasySetup)
        End Get
    End Property

    Default Public ReadOnly Property Setup(ByVal sName As String) As IEasySetup Implements IEasySetupManager.Setup
        Get
            Return Nothing
        End Get
    End Property

    Public Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean Implements IEasySetupManager.TryGetSetup
        oSetup = Nothing
        Return False
    End Function

    Public Sub Load(ByVal sPath As String) Implements IEasySetupManager.Load
        Throw New NotSupportedException()
    End Sub
    Public Sub Save() Implements IEasySetupManager.Save
        Throw New NotSupportedException()
    End Sub
    Public Sub Compile() Implements IEasySetupManager.Compile
        Throw New NotSupportedException()
    End Sub
    Public Sub Dispose() Implements IEasySetupManager.Dispose
    End Sub
    Public Function Edit() As Boolean Implements IEasySetupManager.Edit
        Throw New NotSupportedException()
    End Function
    Public Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements IEasySetupManager.CodeTimeframe
        Throw New NotSupportedException()
    End Function
    Public Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean Implements IEasySetupManager.DecodeTimeframe
        Throw New NotSupportedException()
    End Function
    Public Function GetColorIndex(ByVal nColor As Integer) As Integer Implements IEasySetupManager.GetColorIndex
        Throw New NotSupportedException()
    End Function
    Public Function GetColor(ByVal nColorIndex As Integer) As Integer Implements IEasySetupManager.GetColor
        Throw New NotSupportedException()
    End Function
    Public Function GetColorGDI(ByVal nColorIndex As Integer) As Integer Implements IEasySetupManager.GetColorGDI
        Throw New NotSupportedException()
    End Function
    Public Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean Implements IEasySetupManager.GetRuleFormula
        Throw New NotSupportedException()
    End Function
    Public Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors As Integer(), ByRef abCurrentTimeframe As Boolean()) As Integer Implements IEasySetupManager.ExtractDrawInfo
        Throw New NotSupportedException()
    End Function
    Public Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String Implements IEasySetupManager.ExtractTooltipInfo
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>
''' The host's chart template manager (goChartTemplateManager): the templates are the files in the Templates folder under
''' the user folder (a template's name is its file name without the extension); "Default" is the default template.
''' Members the plug-ins never call fail.
''' </summary>
Public Class CHostChartTemplates
    Implements IChartTemplateManager

    Public Function GetDefaultTemplate() As String Implements IChartTemplateManager.GetDefaultTemplate
        Return "Default"
    End Function

    Public Function GetTemplateNames(ByRef asNames() As String) As Integer Implements IChartTemplateManager.GetTemplateNames
        Dim sFolder As String = Path.Combine(OSUtility.modAppUtils.UserAppPath, "Templates")
        asNames = If(Directory.Exists(sFolder), Directory.GetFiles(sFolder).Select(Function(s) Path.GetFileNameWithoutExtension(s)).OrderBy(Function(s) s).ToArray(), New String() {})
        Return asNames.Length
    End Function

    Public Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate Implements IChartTemplateManager.GetTemplate
        Throw New NotSupportedException()
    End Function

    Public Sub CleanupOmniLanguage() Implements IChartTemplateManager.CleanupOmniLanguage
        Throw New NotSupportedException()
    End Sub
End Class
