Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports EldeLin

''' <summary>
''' Writes the script function that lets a script call an SDK indicator plug-in by its name, e.g.
''' "Return MyIndicator(14)". The voting engine hands each SDK indicator it loads to Init, and the
''' source from GetWrapper goes to modSDKWrapper.AddToModule, which builds all of them into the
''' SDK wrapper DLL (one module, compiled against EldeLin and OSLanguage).
''' The function takes the plug-in's parameters (their current values as defaults), creates the
''' plug-in by ProgID through gdelCreatePlottable, sets the parameters and returns the values of
''' GetEntryFilterData for the script's symbol (OSLanguage.SymbolData); on failure the script
''' failure flag is set and a zero series of the symbol's length comes back.
''' </summary>
Public Class CCreateWrapper

    ''' <summary>
    ''' One instance serves the whole load: Init replaces what it wraps.
    ''' </summary>
    Private Shared moInstance As CCreateWrapper

    Private moIndicator As CIndicatorBase
    Private msProgID As String
    Private msWrapper As String = String.Empty

    Public Shared Function GetInstance() As CCreateWrapper
        Dim sNativeInfo As String = String.Empty
        Try
            If moInstance Is Nothing Then moInstance = New CCreateWrapper
            Return moInstance
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub Init(ByVal oIndicator As CIndicatorBase, ByVal sProgID As String)
        moIndicator = oIndicator
        msProgID = sProgID
        msWrapper = String.Empty
    End Sub

    ''' <summary>
    ''' The source GenerateWrapper wrote: one Public Function for the module of the wrapper DLL.
    ''' </summary>
    Public ReadOnly Property GetWrapper() As String
        Get
            Return msWrapper
        End Get
    End Property

    Public Sub GenerateWrapper()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oCode As New StringBuilder
            Dim asParams As New List(Of String)
            Dim asSets As New List(Of String)
            Dim colNames As New List(Of String)
            Dim sParam As String
            Dim nIndex As Integer

            For nIndex = 0 To moIndicator.NumParameters - 1
                Select Case moIndicator.ParameterType(nIndex)
                    Case enuParamType.enuParamTypeString
                        sParam = UniqueName("s", moIndicator.ParameterName(nIndex), colNames)
                        asParams.Add("Optional ByVal " & sParam & " As String = " & Quote(moIndicator.ParameterValueString(nIndex)))
                        asSets.Add("_oIndicator.ParameterValueString(" & nIndex & ") = " & sParam)
                    Case enuParamType.enuParamTypeBoolean
                        sParam = UniqueName("b", moIndicator.ParameterName(nIndex), colNames)
                        asParams.Add("Optional ByVal " & sParam & " As Boolean = " & If(moIndicator.ParameterValue(nIndex) <> 0, "True", "False"))
                        asSets.Add("_oIndicator.ParameterValue(" & nIndex & ") = If(" & sParam & ", 1, 0)")
                    Case enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypePeriod
                        sParam = UniqueName("n", moIndicator.ParameterName(nIndex), colNames)
                        asParams.Add("Optional ByVal " & sParam & " As Integer = " & CInt(moIndicator.ParameterValue(nIndex)).ToString(CultureInfo.InvariantCulture))
                        asSets.Add("_oIndicator.ParameterValue(" & nIndex & ") = " & sParam)
                    Case Else
                        sParam = UniqueName("f", moIndicator.ParameterName(nIndex), colNames)
                        asParams.Add("Optional ByVal " & sParam & " As Single = " & moIndicator.ParameterValue(nIndex).ToString("R", CultureInfo.InvariantCulture) & "!")
                        asSets.Add("_oIndicator.ParameterValue(" & nIndex & ") = " & sParam)
                End Select
            Next

            oCode.AppendLine("    <Editor.COTLanguageFunctions(), Editor.CProperty(" & Quote(moIndicator.ShortName) & ", " & Quote(msProgID) & ", " & Quote(SDKCATEGORY) & ", """", " &
                             Quote(moIndicator.Description) & ", """", Editor.CProperty.enuLongsShorts.Both)> _")
            oCode.AppendLine("    Public Function " & CIDE.ScriptNameFix(moIndicator.Name, False) & "(" & String.Join(", ", asParams) & ") As Single()")
            oCode.AppendLine("        Dim _oIndicator As CIndicatorBase = CType(gdelCreatePlottable(" & Quote(msProgID) & "), CIndicatorBase)")
            oCode.AppendLine("        Dim _afLong() As Single, _afShort() As Single, _bSeparate As Boolean")
            oCode.AppendLine("        If _oIndicator IsNot Nothing Then")
            For Each sParam In asSets
                oCode.AppendLine("            " & sParam)
            Next
            oCode.AppendLine("            If _oIndicator.GetEntryFilterData(SymbolData, IndicatorLib, _afLong, _afShort, _bSeparate) Then Return _afLong")
            oCode.AppendLine("        End If")
            oCode.AppendLine("        _SetVBAFailure(True)")
            oCode.AppendLine("        ReDim _afLong(SymbolData.NumRec - 1)")
            oCode.AppendLine("        Return _afLong")
            oCode.AppendLine("    End Function")

            msWrapper = oCode.ToString
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The parameter's name as an identifier with the type prefix, e.g. "Smoothing Periods" gives
    ''' "nSmoothing_Periods"; a name taken already gets its position added.
    ''' </summary>
    Private Shared Function UniqueName(ByVal sPrefix As String, ByVal sName As String, ByVal colNames As List(Of String)) As String
        Dim sUnique As String = sPrefix & CIDE.ScriptNameFix(If(sName, String.Empty).Trim, False)
        If colNames.Exists(Function(s) String.Compare(s, sUnique, True) = 0) Then sUnique &= colNames.Count
        colNames.Add(sUnique)
        Return sUnique
    End Function

    Private Shared Function Quote(ByVal sText As String) As String
        Return """" & If(sText, String.Empty).Replace("""", """""").Replace(vbCr, " ").Replace(vbLf, " ") & """"
    End Function

End Class
