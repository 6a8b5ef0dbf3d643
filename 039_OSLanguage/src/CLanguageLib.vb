''' <summary>
''' The plug-in lists the language functions look plug-ins up in: display name to class name
''' (PluginData, IndicatorData) and system short name to class name (SystemAsIndicator). The host
''' hands them over once through InitSDK.
''' </summary>
Public Class CLanguageLib

    Public Shared mcolIndicators As SortedList
    Public Shared mcolIndicatorsByShortName As SortedList
    Public Shared mcolSystemsByShortName As SortedList

    Public Sub InitSDK(ByVal colIndicators As SortedList, ByVal colIndicatorsByShortName As SortedList, ByVal colSystemsByShortName As SortedList)
        mcolIndicators = colIndicators
        mcolIndicatorsByShortName = colIndicatorsByShortName
        mcolSystemsByShortName = colSystemsByShortName
    End Sub

End Class
