' Wraps a CIndicatorBase and forwards nearly every member to it, adding exception logging and
' evaluation on another timeframe. Wrapped members sit in a Try whose When filter calls
' FilterNativeException. An accepted exception goes to LogError, and the getter or function then
' returns its type's default. Rejected exceptions, and those from most setters, which are
' unwrapped, reach the caller. When the inner indicator has a Timeframe or FixedTimeframe,
' GetEntryFilterData runs it on a data period at another level and maps the values onto the
' chart's bars, and Plot draws those arrays itself. GetBarNum swaps those values for bar indexes.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports EldeLin
Imports OG = OSGraphs

''' <summary>
''' Subclasses CIndicatorBase so it can stand wherever an indicator is expected. It implements
''' INSIndicator through the two private members at the end, which cast their interface arguments
''' and call the overrides in this class.
''' </summary>
Public Class CIndicatorWrapper
    Inherits CIndicatorBase
    Implements INSIndicator

#Region "Nested Types"

    ' We don't use the integral IIndicatorValues interface because in some cases (ie. FrontRunnerIndicator), we need to keep value of 
    ' long and short arrays separate
    Private Class CIndicatorValues
        ''' <summary>
        ''' Child data period that the arrays below were computed on. GetEntryFilterDataDynamic
        ''' later looks chart bar dates up in it to find which index to copy.
        ''' </summary>
        Public DP As COTDPBase
        ''' <summary>
        ''' Long, or only, output of the inner indicator on DP, filled ByRef by its
        ''' GetEntryFilterData. In bar-number mode it is left Nothing and is never read, because the
        ''' If operator evaluates only the branch it picks.
        ''' </summary>
        Public LongValues() As Single
        ''' <summary>
        ''' Short output. It is read only when SeparateArrays is True; otherwise the long value is
        ''' copied into the short result.
        ''' </summary>
        Public ShortValues() As Single
        ''' <summary>
        ''' Flag returned by the inner indicator. In bar-number mode the inner indicator is not run,
        ''' so this stays at its default, False.
        ''' </summary>
        Public SeparateArrays As Boolean
    End Class

#End Region

#Region " Members "

    ''' <summary>
    ''' The indicator every member forwards to (set once by New).
    ''' </summary>
    Private moIndicator As CIndicatorBase

    ''' <summary>
    ''' Stores the reference without checking it. NumLines and NumParameters answer 0 when it is
    ''' Nothing, while the other forwarding members dereference it directly.
    ''' </summary>
    Public Sub New(ByVal oIndicator As CIndicatorBase)
        moIndicator = oIndicator
    End Sub

    ''' <summary>
    ''' When True, GetEntryFilterData and the timeframe helpers output bar positions instead of
    ''' asking the inner indicator for values. On oDP itself that is the chart's own index through
    ''' GetBarNums; on another level it is the index of the matching bar in that level's data
    ''' period.
    ''' </summary>
    Private mbGetBarNum As Boolean
    ''' <summary>
    ''' Public switch for mbGetBarNum. Set it before calling GetEntryFilterData or Plot, since both
    ''' read the field on every call.
    ''' </summary>
    Public Property GetBarNum() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            ' Pattern used by almost every member below. The When clause runs
            ' FilterNativeException before the stack unwinds and hands it
            ' Marshal.GetExceptionPointers for the current exception. The exception is caught only
            ' when the filter returns True.
            Try

                Return mbGetBarNum

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' LogError gets the VB Err number and description, which the Catch fills from ex.
                ' It also gets the managed stack trace followed by whatever text sNativeInfo holds
                ' after the filter ran. Control then leaves the getter without a Return, so the
                ' caller receives the type's default, here False.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Like most setters in this class, it is not inside a Try, so an exception here
            ' reaches the caller without being logged by this class.
            mbGetBarNum = value
        End Set
    End Property

#End Region

#Region " Methods "

#Region " Initialize Methods "

    ''' <summary>
    ''' Both InitializeIndicator overloads only forward. The wrapper keeps no copy of the type, so
    ''' IndicatorType and PlotType read back whatever the inner indicator stored.
    ''' </summary>
    Public Overrides Sub InitializeIndicator(ByVal nIndiType As EldeLin.enuIndicatorType, ByVal bSignalsBased As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeIndicator(nIndiType, bSignalsBased)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeIndicator(ByVal nIndiType As EldeLin.enuIndicatorType)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeIndicator(nIndiType)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Equals, ToString, GetHashCode "

    ''' <summary>
    ''' Hashes as the wrapped indicator, so a wrapper and its inner indicator give the same hash
    ''' code. A caught exception yields 0.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim sNativeInfo As String = String.Empty
        Try

            Return moIndicator.GetHashCode

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Reads and writes the inner indicator's flag. Plot and the timeframe helpers use the
    ''' bSeperateArrays value returned by GetEntryFilterData, not this property.
    ''' </summary>
    Public Overrides Property SeparateArrays() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.SeparateArrays
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            moIndicator.SeparateArrays = value
        End Set
    End Property

#End Region

#Region " Interface Methods "

    ''' <summary>
    ''' Plot reads this to decide whether price-based and price-envelope indicators are drawn on
    ''' price scale.
    ''' </summary>
    Public ReadOnly Property IndicatorType() As EldeLin.enuIndicatorType
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.IndicatorType

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property PlotType() As EldeLin.enuPlotType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.PlotType

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' ResetLines and ResetParameters act only on the inner indicator. The wrapper's own
    ''' mbGetBarNum is left as it is.
    ''' </summary>
    Public Overrides Sub ResetLines()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.ResetLines()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ResetParameters()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.ResetParameters()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the inner indicator. The wrapper holds nothing else to release, and moIndicator
    ''' still refers to the disposed object afterwards.
    ''' </summary>
    Public Overrides Sub Dispose()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.Dispose()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The ordering is entirely the inner indicator's. A caught exception makes the result 0, which
    ''' callers read as equal.
    ''' </summary>
    Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return moIndicator.Compare(x, y)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Passes the wrapper itself (Me) as the first argument, not moIndicator, so the inner Compare
    ''' sees the wrapper on the left and obj on the right.
    ''' </summary>
    Public Overrides Function CompareTo(ByVal obj As Object) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return Compare(Me, obj)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Both InitializeDescription overloads forward unchanged. Name, ShortName and Description
    ''' later read the stored values back from the inner indicator.
    ''' </summary>
    Public Overrides Sub InitializeDescription(ByVal nLibraryId As Integer, ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeDescription(nLibraryId, sName, sShortName, sDescription)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeDescription(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeDescription(sName, sShortName, sDescription)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' MenuCategory reads this value back from the inner indicator; the wrapper stores nothing.
    ''' </summary>
    Public Overrides Sub InitializeMenuCategory(ByVal sMenuCategory As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeMenuCategory(sMenuCategory)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The arrays and the image are handed over exactly as received. No check of their lengths
    ''' against nNumLines happens in the wrapper.
    ''' </summary>
    Public Overrides Sub InitializeDisplaySettings(ByVal nNumLines As Integer, ByVal asLineName() As String, ByVal anLineColorDefault() As Color, ByVal anLineStyleDefault() As enuLineStyle, ByVal anLineWidthDefault() As Short, ByVal oDescriptiveImage As Image)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeDisplaySettings(nNumLines, asLineName, anLineColorDefault, anLineStyleDefault, anLineWidthDefault, oDescriptiveImage)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeParameterDisplaySettings(ByVal afMinDisplayValue() As Single, ByVal afMaxDisplayValue() As Single, ByVal abParamUsesUnit() As Boolean, ByVal anEnumCount() As Integer, ByVal anEnumValues()() As Integer, ByVal asEnumNames()() As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeParameterDisplaySettings(afMinDisplayValue, afMaxDisplayValue, abParamUsesUnit, anEnumCount, anEnumValues, asEnumNames)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeParameterDisplaySettings(ByVal nParamID As Integer, ByVal fMinDisplayValue As Single, ByVal fMaxDisplayValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeParameterDisplaySettings(nParamID, fMinDisplayValue, fMaxDisplayValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeParameters(ByVal nNumParameters As Integer, ByVal asParamName() As String, ByVal anParamType() As enuParamType, ByVal afParamFixValue() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeParameters(nNumParameters, asParamName, anParamType, afParamFixValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' afMin, afMax and afInc are ByRef here and are passed on ByRef, so arrays the inner indicator
    ''' allocates or replaces reach the original caller.
    ''' </summary>
    Public Overrides Sub InitializeMinMaxIncArray(ByVal anParamType() As enuParamType, ByRef afMin() As Single, ByRef afMax() As Single, ByRef afInc() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeMinMaxIncArray(anParamType, afMin, afMax, afInc)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeParametersString(ByVal nNumParametersString As Integer, ByVal anParamIndexString() As Integer, ByVal asParamFixValueString() As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeParametersString(nNumParametersString, anParamIndexString, asParamFixValueString)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub InitializeOptimization(ByVal afParamMinValue() As Single, ByVal afParamMaxValue() As Single, ByVal afParamIncValue() As Single, ByVal abParamOptimized() As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.InitializeOptimization(afParamMinValue, afParamMaxValue, afParamIncValue, abParamOptimized)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' This and the read-only flags after it (Proprietary, Cloud, HeatMap, MarketVision) are plain
    ''' reads of the inner indicator. A caught exception turns each into 0 or False.
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.LibraryID
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Proprietary() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Proprietary
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Cloud() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Cloud
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HeatMap() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatMap
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property MarketVision() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MarketVision
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The string getters from here down to Description return Nothing after a caught exception.
    ''' </summary>
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.MenuCategory

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Name

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ShortName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ShortName

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ShortNameParam() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ShortNameParam

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.Summary

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Description

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The setter is unwrapped. Toggling Enabled or Hidden changes only the inner indicator's
    ''' state.
    ''' </summary>
    Public Overrides Property Enabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Enabled
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            moIndicator.Enabled = Value
        End Set
    End Property

    Public Overrides Property Hidden() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Hidden
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            moIndicator.Hidden = Value
        End Set
    End Property

    ''' <summary>
    ''' Parent lives on the inner indicator and the wrapper has no copy of its own, so a value set
    ''' through either object is seen through both.
    ''' </summary>
    Public Overrides Property Parent() As EldeLin.CSystemPlotBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.Parent

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.CSystemPlotBase)
            moIndicator.Parent = Value
        End Set
    End Property

    ''' <summary>
    ''' The crosshair value is kept by the inner indicator; the wrapper adds logging on read only.
    ''' </summary>
    Public Overrides Property CrosshairValue() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.CrosshairValue
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            moIndicator.CrosshairValue = Value
        End Set
    End Property

    ''' <summary>
    ''' SetSymbol, SetTimeframe, SetFixedTimeframe and SetTimeframeMethod only store values on the
    ''' inner indicator. GetEntryFilterData and Plot read Timeframe, FixedTimeframe and
    ''' TimeframeMethod back from it on each call, so a change takes effect at the next call.
    ''' </summary>
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetTimeframe(ByVal nTimeframe As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetTimeframe(nTimeframe)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetFixedTimeframe(ByVal sFixedTimeframe As String)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetFixedTimeframe(sFixedTimeframe)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetTimeframeMethod(ByVal nTimeframeMethod As enuHigherTimeframesMethod)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetTimeframeMethod(nTimeframeMethod)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType return what SetSymbol stored on the inner
    ''' indicator.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Symbol
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Country
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Exchange
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.SymbolType

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' A non-zero value puts Plot and GetEntryFilterData on the timeframe path. If FixedTimeframe
    ''' is also set, the fixed value takes priority.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.Timeframe

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Any non-empty value is parsed by ParseTimeframe. An unparseable one makes GetEntryFilterData
    ''' return False, and Plot then draws nothing.
    ''' </summary>
    Public Overrides ReadOnly Property FixedTimeframe() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.FixedTimeframe

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' enuUseCurrentBar selects GetEntryFilterDataDynamic when the target is above the chart. Any
    ''' other value selects GetEntryFilterDataPreviousBar.
    ''' </summary>
    Public Overrides ReadOnly Property TimeframeMethod() As enuHigherTimeframesMethod
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.TimeframeMethod

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Takes oDP ByRef and passes it on ByRef, so a replacement data period chosen by the inner
    ''' indicator replaces the caller's variable. False, or a caught exception, stops Plot and
    ''' GetEntryFilterData early.
    ''' </summary>
    Public Overrides Function AdjustDP(ByRef oDP As CNSDPBase) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Return moIndicator.AdjustDP(oDP)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Declared Default, so wrapper(n) means LineColorChanged(n). Colors here are Integer, unlike
    ''' LineColor, which uses Color.
    ''' </summary>
    Default Public Overrides Property LineColorChanged(ByVal nIndex As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.LineColorChanged(nIndex)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Integer)
            moIndicator.LineColorChanged(nIndex) = nColor
        End Set
    End Property

    Public Overrides Property LineWidthChanged(ByVal nIndex As Integer) As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.LineWidthChanged(nIndex)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nWidth As Short)
            moIndicator.LineWidthChanged(nIndex) = nWidth
        End Set
    End Property

    Public Overrides Property LineStyleChanged(ByVal nIndex As Integer) As enuLineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.LineStyleChanged(nIndex)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nStyle As enuLineStyle)
            moIndicator.LineStyleChanged(nIndex) = nStyle
        End Set
    End Property

    ''' <summary>
    ''' Assigning to the property name sets the return value. A missing inner indicator gives 0
    ''' rather than an exception. GetUpperLowerLineIndexes reads the inner NumLines directly instead
    ''' of this property.
    ''' </summary>
    Public Overrides ReadOnly Property NumLines() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumLines = If(moIndicator Is Nothing, 0, moIndicator.NumLines)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property LineName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineName(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike most setters, this one sits inside the filtered Try. A caught exception is logged and
    ''' the name is simply not set.
    ''' </summary>
    Public Overrides WriteOnly Property SetLineName(ByVal nIndex As Integer) As String
        Set(ByVal sName As String)
            Dim sNativeInfo As String = String.Empty
            Try
                moIndicator.SetLineName(nIndex) = sName
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The three default-line getters return the values given to InitializeDisplaySettings as the
    ''' inner indicator holds them.
    ''' </summary>
    Public Overrides ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineColorDefault(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineStyleDefault(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineWidthDefault(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Plot reads LineColor, LineStyle and LineWidth through these properties for the line indexes
    ''' it picked, so user changes stored on the inner indicator show up in the mapped drawing.
    ''' </summary>
    Public Overrides Property LineColor(ByVal nIndex As Integer) As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineColor(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Color)
            moIndicator.LineColor(nIndex) = nColor
        End Set
    End Property

    Public Overrides Property LineProperty(ByVal nIndex As Integer) As CPlottableBase.GivenProperty
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineProperty(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nProperty As CPlottableBase.GivenProperty)
            moIndicator.LineProperty(nIndex) = nProperty
        End Set
    End Property

    Public Overrides Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineStyle(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineStyle As enuLineStyle)
            moIndicator.LineStyle(nIndex) = nLineStyle
        End Set
    End Property

    Public Overrides Property LineWidth(ByVal nIndex As Integer) As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.LineWidth(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLineWidth As Short)
            moIndicator.LineWidth(nIndex) = nLineWidth
        End Set
    End Property

    Public Overrides ReadOnly Property DescriptiveImage() As Image
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.DescriptiveImage

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrLineColor() As Integer()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrLineColor

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrLineStyle() As enuLineStyle()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrLineStyle

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrLineWidth() As Short()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ArrLineWidth

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' anValues and asNames come back ByRef from the inner call. The Integer result is 0 after a
    ''' caught exception, with the arrays holding whatever they held at that point.
    ''' </summary>
    Public Overrides Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try

            Return moIndicator.ParameterDisplayEnum(nIndex, anValues, asNames)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterDisplayMin(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterDisplayMax(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterUsesUnit(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False after a caught exception, the same as for invalid parameters.
    ''' sErrorDescription then holds whatever the inner call had put there.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Return moIndicator.ValidParameters(sErrorDescription)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Like NumLines, the getter answers 0 when there is no inner indicator. The setter has no such
    ''' check.
    ''' </summary>
    Public Overrides Property NumParameters() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return If(moIndicator Is Nothing, 0, moIndicator.NumParameters)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNumParameters As Integer)
            moIndicator.NumParameters = nNumParameters
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterName(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterType(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Stores the fixed value on the inner indicator; ParameterFixedValue and
    ''' ArrayParameterFixedValue read it back from there.
    ''' </summary>
    Public Overrides Sub SetParameterFixedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterFixedValue(nIndex, fValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterFixedValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayParameterFixedValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterFixedValue

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Single)
            moIndicator.ParameterValue(nIndex) = nValue
        End Set
    End Property

    ''' <summary>
    ''' Here the setter is wrapped and the getter is not, the reverse of most properties in this
    ''' class.
    ''' </summary>
    Public Overrides Property ArrParameterValue() As Single()
        Set(ByVal value As Single())
            Dim sNativeInfo As String = String.Empty
            Try
                moIndicator.ArrParameterValue = value

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
        Get
            Return moIndicator.ArrParameterValue
        End Get
    End Property

    ''' <summary>
    ''' Enum and string forms of a parameter value are kept by the inner indicator. The setters
    ''' write through without a Try.
    ''' </summary>
    Public Overrides Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterValueEnum(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            moIndicator.ParameterValueEnum(nIndex) = sValue
        End Set
    End Property

    Public Overrides Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterValueString(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            moIndicator.ParameterValueString(nIndex) = sValue
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ParameterFixedValueString(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function ParametersDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Return moIndicator.ParametersDescription()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The Heatmap and MTVBin settings from here down to MTVBinCustom are stored only on the inner
    ''' indicator. Their getters are wrapped; their setters are not.
    ''' </summary>
    Public Overrides Property HeatmapParameterIndex() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapParameterIndex
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nIndex As Integer)
            moIndicator.HeatmapParameterIndex = nIndex
        End Set
    End Property

    Public Overrides Property HeatmapParameterMinimum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapParameterMinimum
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            moIndicator.HeatmapParameterMinimum = fValue
        End Set
    End Property

    Public Overrides Property HeatmapParameterMaximum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapParameterMaximum
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            moIndicator.HeatmapParameterMaximum = fValue
        End Set
    End Property

    Public Overrides Property HeatmapParameterIncrement() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapParameterIncrement
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            moIndicator.HeatmapParameterIncrement = fValue
        End Set
    End Property

    Public Overrides Property HeatmapLowColor() As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapLowColor
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Color)
            moIndicator.HeatmapLowColor = nColor
        End Set
    End Property

    Public Overrides Property HeatmapMiddleColor() As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapMiddleColor
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Color)
            moIndicator.HeatmapMiddleColor = nColor
        End Set
    End Property

    Public Overrides Property HeatmapHighColor() As Color
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.HeatmapHighColor
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nColor As Color)
            moIndicator.HeatmapHighColor = nColor
        End Set
    End Property

    Public Overrides Property MTVBinMethod() As enuMTVisionBinMethod
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MTVBinMethod
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nMethod As enuMTVisionBinMethod)
            moIndicator.MTVBinMethod = nMethod
        End Set
    End Property

    Public Overrides Property MTVBinMinimum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MTVBinMinimum
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fMinimum As Single)
            moIndicator.MTVBinMinimum = fMinimum
        End Set
    End Property

    Public Overrides Property MTVBinMaximum() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MTVBinMaximum
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fMaximum As Single)
            moIndicator.MTVBinMaximum = fMaximum
        End Set
    End Property

    Public Overrides Property MTVBinNumbers() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MTVBinNumbers
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nNumbers As Integer)
            moIndicator.MTVBinNumbers = nNumbers
        End Set
    End Property

    Public Overrides Property MTVBinCustom() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.MTVBinCustom
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sCustom As String)
            moIndicator.MTVBinCustom = sCustom
        End Set
    End Property

    ''' <summary>
    ''' The minimum, maximum, increment and optimisation setters forward index and value unchanged.
    ''' The wrapper does no range check on nIndex.
    ''' </summary>
    Public Overrides Sub SetParameterMinValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterMinValue(nIndex, fValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameterMaxValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterMaxValue(nIndex, fValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameterIncrementValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterIncrementValue(nIndex, fValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameterOptimized(ByVal nIndex As Integer, ByVal bOptimized As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterOptimized(nIndex, bOptimized)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub SetParameterOptimizedValue(ByVal nIndex As Integer, ByVal fValue As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.SetParameterOptimizedValue(nIndex, fValue)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterMinValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The array getters return whatever array the inner indicator exposes for the whole parameter
    ''' set.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayParameterMinValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterMinValue

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterMaxValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayParameterMaxValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterMaxValue

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterIncrementValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayParameterIncrementValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterIncrementValue

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The setter writes one optimisation value straight to the inner indicator, with no Try.
    ''' </summary>
    Public Overrides Property ParameterOptimizeValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ParameterOptimizeValue(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            moIndicator.ParameterOptimizeValue(nIndex) = fValue
        End Set
    End Property

    Public Overrides Property ArrayParameterOptimizeValue() As Single()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterOptimizeValue

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value() As Single)
            moIndicator.ArrayParameterOptimizeValue = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the inner ArrayParameterOptimized array rather than calling the inner
    ''' ParameterOptimized property. An index outside that array throws inside the Try, and the
    ''' filter decides whether False is returned.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.ArrayParameterOptimized(nIndex)

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayParameterOptimized() As Boolean()
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.ArrayParameterOptimized

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' afMaxParam is ByRef, so the inner indicator may rewrite it. The returned count is 0 after a
    ''' caught exception.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Return moIndicator.WarmupPeriod(afMaxParam)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Property RightClickGraph() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.RightClickGraph

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            moIndicator.RightClickGraph = value
        End Set
    End Property

    ''' <summary>
    ''' SupportsHeatmap, SupportsMarketVision and SupportsTimeframe report the inner indicator's
    ''' capabilities. The wrapper adds none of its own, even though it implements the timeframe
    ''' mapping.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.SupportsHeatmap

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.SupportsMarketVision

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.SupportsTimeframe

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property Library() As EldeLin.CLibraryBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.Library

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.CLibraryBase)
            moIndicator.Library = value
        End Set
    End Property

    Public Overrides Property DisplayCaption() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.DisplayCaption

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            moIndicator.DisplayCaption = value
        End Set
    End Property

    ''' <summary>
    ''' SignalsBased reflects the flag passed to the two-argument InitializeIndicator overload, as
    ''' the inner indicator stores it.
    ''' </summary>
    Public Overrides ReadOnly Property SignalsBased() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try

                Return moIndicator.SignalsBased

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.Compiled

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' MakeProperietary, MakeCloud, MakeHeatmap and MakeMarketVision change the inner indicator
    ''' only. The matching read-only flags above also read from the inner indicator.
    ''' </summary>
    Public Overrides Sub MakeProperietary()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.MakeProperietary()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' StrategyBlock and StrategyName are stored on the inner indicator; the setters are unwrapped.
    ''' </summary>
    Public Overrides Property StrategyBlock() As EldeLin.CStrategyBlockBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.StrategyBlock

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.CStrategyBlockBase)
            moIndicator.StrategyBlock = value
        End Set
    End Property

    Public Overrides Property StrategyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicator.StrategyName

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            moIndicator.StrategyName = value
        End Set
    End Property

    Public Overrides Function ParameterDisplayEnum1(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try

            Return moIndicator.ParameterDisplayEnum1(nIndex, anValues, asNames)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub MakeCloud()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.MakeCloud()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub MakeHeatmap()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.MakeHeatmap()
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub MakeMarketVision()
        Dim sNativeInfo As String = String.Empty
        Try
            moIndicator.MakeMarketVision()

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the indicator on oPlot. With a timeframe set, it computes mapped arrays through
    ''' GetEntryFilterData and draws them itself, either on price scale or as full-scale lines.
    ''' Without one, it prepares an optional custom scale, lets the inner indicator draw, then
    ''' applies that scale to every graph.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeInfo As String = String.Empty
        Try

            ' This is the same test that GetEntryFilterData uses to enter its timeframe path, so
            ' the arrays fetched below are already mapped onto oDP's bars.
            If _
                moIndicator.Timeframe <> 0 OrElse moIndicator.FixedTimeframe <> String.Empty _
                Then
                Dim afLongIndicator(), afShortIndicator() As Single
                Dim bSeperateArrays As Boolean

                ' A False here also covers a caught exception inside GetEntryFilterData and an
                ' unparseable fixed timeframe. In every such case nothing is drawn.
                If Not GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Return

                Dim nLowerLine, nUpperLine As Integer
                ' Picks which line's color, style and width to use: the line named with UPP for
                ' the long array and the line named with LOW for the short one.
                GetUpperLowerLineIndexes(nLowerLine, nUpperLine)

                ' Every zone whose value lies between enuChartZonePlot1 and enuChartZonePlot16 is treated as a lower
                ' pane, so the order of those enum values matters.
                If _
                    CInt(oPlot.PlotArea) < CInt(enuPCDChartZone.enuChartZonePlot1) OrElse _
                    CInt(oPlot.PlotArea) > CInt(enuPCDChartZone.enuChartZonePlot16) _
                    Then
                    ' if the Price Chart is NOT in a LowerPane or the actual chart is about a lowerpane indicator,
                    ' we just plot exactly what the code gave us.
                    If _
                        oPlot.PlotArea = enuPCDChartZone.enuChartZonePricePlot OrElse _
                        IndicatorType = enuIndicatorType.enuIndicatorTypePriceBased OrElse _
                        IndicatorType = enuIndicatorType.enuIndicatorTypePriceEnvelope _
                        Then
                        ' Draws the long array over bars 0 to NumRec-1 with the upper line's
                        ' settings. ColorTranslator.ToWin32 turns the Color into the Win32 integer
                        ' form passed to PlotPriceIndicator.
                        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLongIndicator, ColorTranslator.ToWin32(LineColor(nUpperLine)), LineStyle(nUpperLine), LineWidth(nUpperLine))
                        ' The short array is drawn only when it is separate; otherwise it would
                        ' duplicate the long one.
                        If bSeperateArrays Then oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afShortIndicator, ColorTranslator.ToWin32(LineColor(nLowerLine)), LineStyle(nLowerLine), LineWidth(nLowerLine))
                        ' Returns so that the full-scale drawing below is skipped.
                        Return
                    End If
                End If

                ' otherwise, transform the auto- to a full-scale indicator
                If bSeperateArrays Then
                    ' Minimum and maximum arrays built from both long and short arrays give one
                    ' shared scale, so both lines are drawn against the same range.
                    Dim afMinScaleValues() As Single = oIndicators.indMinArray(0, oDP.NumRec, afLongIndicator, afShortIndicator)
                    Dim afMaxScaleValues() As Single = oIndicators.indMaxArray(0, oDP.NumRec, afLongIndicator, afShortIndicator)

                    ' Both lines receive the same min and max arrays, so their heights can be
                    ' compared.
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ColorTranslator.ToWin32(LineColor(nUpperLine)), LineStyle(nUpperLine), LineWidth(nUpperLine), afMinScaleValues, afMaxScaleValues)
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, ColorTranslator.ToWin32(LineColor(nLowerLine)), LineStyle(nLowerLine), LineWidth(nLowerLine), afMinScaleValues, afMaxScaleValues)

                    ' The same arrays also set the pane's automatic scale.
                    oPlot.PlotFullScaleAuto(afMinScaleValues, afMaxScaleValues)
                Else
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), _
                                            LineWidth(0), afLongIndicator, afLongIndicator)
                    oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)
                End If

            Else

                'Make sure we have at least one value to key off of to avoid referencing the first element
                'of an empty array
                If Not AdjustDP(oDP) Then Exit Sub

                Dim afMin() As Single
                Dim afMax() As Single
                Dim bCustomScaleOK As Boolean

                ' This must run before moIndicator.Plot. It takes oDP ByRef, and when the scale's
                ' second field is not "Y" it swaps in a cloned data period, which is then what the
                ' inner Plot receives.
                bCustomScaleOK = AdjustPlotIndicator(oPlot, oIndicators, oDP, afMin, afMax)

                moIndicator.Plot(oDP, oIndicators, oPlot, oSignals)

                ' Runs only when AdjustPlotIndicator succeeded; otherwise the scaling chosen by
                ' the inner Plot stays.
                If bCustomScaleOK Then
                    ' Graph indexes run from 1 to NumGraphs. Each graph must be an OSGraphs
                    ' CSystemPlotObj, or the CType throws inside the Try.
                    For nLoop As Integer = 1 To oPlot.NumGraphs
                        CType(oPlot.GetGraph(nLoop), OG.CSystemPlotObj).SetScaleValues(afMin, afMax)
                    Next
                End If

            End If
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' A caught exception part-way through leaves whatever was already drawn.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds a custom scale from oPlot.Scale, a tab-separated string of a short name, a flag and
    ''' parameter values. It creates that indicator, applies the parameters, runs it on the chart
    ''' data and asks it for a custom scale. If the indicator gives none, its own values serve as
    ''' both bounds. On any mismatch or failure it returns False, leaving the scale arrays
    ''' unassigned.
    ''' </summary>
    Private Function AdjustPlotIndicator(ByVal oPlot As CSystemPlotExBase, ByVal oIndiLib As CIndicatorLibBase, ByRef oDP As CNSDPBase, ByRef afMinScaleValues() As Single, ByRef afMaxScaleValues() As Single) As Boolean

        ' An empty Scale means no custom scale was chosen, so the caller keeps the inner
        ' indicator's own scaling.
        If oPlot.Scale = String.Empty Then Return False

        Dim asValues() As String = oPlot.Scale.Split(CChar(ControlChars.Tab))    ' First element is the indicator name, then each element is a param
        ' Looks the indicator up by short name. An unknown name gives Nothing, and the method
        ' returns False.
        Dim ind As CIndicatorBase = goIVotingEngineLib.CreateIndicatorObjectByShortName(asValues(0))

        If ind Is Nothing Then Return False

        ' The two leading fields are not parameters: {"name", "Y", "14"} gives 1 parameter with
        ' the value 14. A string with no tab gives -1.
        Dim nParameterCount As Integer = asValues.Length - 2

        ' The count must match exactly; extra or missing values refuse the whole scale rather than
        ' applying part of it.
        If nParameterCount <> ind.NumParameters Then Return False

        For nIndex As Integer = 0 To nParameterCount - 1
            ' Each value from field 2 onward is converted with OSUtility.StringToNumericUS and
            ' set, in order, on parameter nIndex.
            ind.ParameterValue(nIndex) = OSUtility.StringToNumericUS(asValues(nIndex + 2))
        Next nIndex

        Dim afIndicatorValues() As Single
        Dim afShortValues() As Single
        Dim bSeparate As Boolean

        ' Runs the scale indicator directly rather than through a wrapper, so no timeframe mapping
        ' applies to it.
        If Not ind.GetEntryFilterData(oDP, oIndiLib, afIndicatorValues, afShortValues, bSeparate) Then Return False

        ' A scale indicator that returns two separate arrays is refused, since only one array can
        ' serve as the scale.
        If bSeparate Then Return False

        'Get array value for mid scale value. I.E., 0 for momentum.
        If asValues(1) <> "Y" Then
            ' Any flag other than exactly "Y" (case-sensitive) rebuilds the data as a clone of oDP
            ' whose prices become the scale indicator's values.
            Dim oNewDP As COTDPBase = DirectCast(goIVotingEngineLib.CloneDP(oDP, True), COTDPBase)

            'We do not have a method for this in DP. Create a new DP with the current values.
            If oNewDP Is Nothing Then Return False

            Dim n As Integer
            For n = 0 To afIndicatorValues.Length - 1
                Dim fLast As Single = afIndicatorValues(n)

                If fLast = -System.Single.MaxValue Then Continue For

                Exit For
            Next n

            ' Replaces leading entries equal to -Single.MaxValue with 0, up to the first other
            ' value. For example, [-Max, -Max, 5, 6] becomes [0, 0, 5, 6]. Later occurrences are
            ' kept.
            For n = 0 To afIndicatorValues.Length - 1
                If afIndicatorValues(n) <> -System.Single.MaxValue Then Exit For
                afIndicatorValues(n) = 0
            Next n

            'Get the midvalue for the display
            'Object is to make one parameter from an array of parameters, as well as any previously
            'calculated results. There are no parameters here. So need to replace the oDP setup without
            'changing the current values. Create a temporary oDp used strictly for getting values for this indicator.
            oNewDP.SetPriceArr(afIndicatorValues.Length, afIndicatorValues, afIndicatorValues, afIndicatorValues, afIndicatorValues, afIndicatorValues, oNewDP.ArrDate, afIndicatorValues)
            ' Every price array of the clone now holds the indicator values, with the clone's own
            ' dates. Because oDP is ByRef, the caller's variable is replaced too.
            oDP = oNewDP
        End If

        ' The custom scale is computed on oDP, which after the "Y" test is either the chart's data
        ' period or the clone.
        If Not ind.GetCustomScale(oDP, oIndiLib, afMinScaleValues, afMaxScaleValues) Then
            ' Fallback: the same array object serves as both minimum and maximum.
            afMinScaleValues = afIndicatorValues
            afMaxScaleValues = afIndicatorValues
        End If

        Return True

    End Function

    ''' <summary>
    ''' Entry point for values. With no timeframe it forwards to the inner indicator, or to
    ''' GetBarNums. With a timeframe it resolves the target level and hands off to the dynamic,
    ''' previous-bar, lower or calculated helper, each returning arrays aligned with oDP's bars.
    ''' Plot and both INSIndicator members reach it.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
                                        ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' oDP is ByVal here, so any data period AdjustDP substitutes stays local to this call
            ' and to the helpers below.
            If Not AdjustDP(oDP) Then Return False

            If _
                moIndicator.Timeframe <> 0 OrElse moIndicator.FixedTimeframe <> String.Empty _
                Then
                ' If we have a specified timeframe...
                Dim nUpperPeriodicity, nBasePeriodicity As EldeLin.enuPeriodicity
                Dim nUpperCompression, nBaseCompression As Short

                ' FixedTimeframe takes priority; Timeframe is consulted only when it is empty.
                If moIndicator.FixedTimeframe <> String.Empty Then
                    ' If we have a fixed timeframe, then get its level
                    If Not ParseTimeframe(moIndicator.FixedTimeframe, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression) Then
                        Return False
                    ElseIf oDP.Periodicity = nUpperPeriodicity AndAlso oDP.Compression = nUpperCompression Then
                        If mbGetBarNum Then
                            Return GetBarNums(oDP, afLongIndicator, afShortIndicator, bSeperateArrays)
                        Else
                            Return moIndicator.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)
                        End If
                    End If
                Else

                    ' Else get the upper and lower periodicities specified by the user
                    If Not goIDataServer.GetUpperLowerTimeframe(oDP.Periodicity, oDP.Compression, moIndicator.Timeframe, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression, Nothing, False) Then
                        ' GetUpperLowerTimeframe works out both levels from the chart's
                        ' periodicity and compression and the Timeframe number. False ends the
                        ' call with no arrays.
                        Return False
                    End If

                End If

                ' At most one of three cases is taken below: above the chart, below it, or a
                ' calculated timeframe at the chart's own base level. When none applies, the call
                ' falls through to a direct evaluation on oDP.
                Dim bIsPeriodicityUpper, bIsPeriodicityLower As Boolean
                ' ParseTimeframe returns enuPeriodMinutes as the upper level for the H prefix, and an
                ' enuPeriodMinutes upper level marks a calculated timeframe.
                Dim bIsCalculatedTimeFrame As Boolean = (nUpperPeriodicity = enuPeriodicity.enuPeriodMinutes)

                ' For a calculated timeframe the direction is judged on the base level, because
                ' the upper level is only enuPeriodMinutes. These tests treat a larger enuPeriodicity
                ' value as a longer bar, so the enum's order is relied on; within the same
                ' periodicity the compression decides.
                If nUpperPeriodicity = enuPeriodicity.enuPeriodMinutes Then
                    ' Example: "h2d" on a 1-day chart gives upper enuPeriodMinutes and base
                    ' enuPeriodDaily with compression 2. The base is daily like the chart and 2 >
                    ' 1, so the target counts as upper.
                    bIsPeriodicityUpper = (nBasePeriodicity > oDP.Periodicity OrElse nBasePeriodicity = oDP.Periodicity AndAlso nBaseCompression > oDP.Compression)
                    bIsPeriodicityLower = (nBasePeriodicity < oDP.Periodicity OrElse nBasePeriodicity = oDP.Periodicity AndAlso nBaseCompression < oDP.Compression)
                Else
                    ' In this branch the upper test compares nBaseCompression and the lower test
                    ' compares nUpperCompression. For a parsed fixed timeframe without H, both
                    ' were set to the same count.
                    bIsPeriodicityUpper = (nUpperPeriodicity > oDP.Periodicity OrElse nUpperPeriodicity = oDP.Periodicity AndAlso nBaseCompression > oDP.Compression)
                    bIsPeriodicityLower = (nUpperPeriodicity < oDP.Periodicity OrElse nUpperPeriodicity = oDP.Periodicity AndAlso nUpperCompression < oDP.Compression)
                End If

                If bIsPeriodicityUpper Then
                    ' The wrapper reads TimeframeMethod from the inner indicator on each call, so
                    ' it must be set there before values are requested.
                    If moIndicator.TimeframeMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                        Return GetEntryFilterDataDynamic(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
                    Else
                        ' Every method other than enuUseCurrentBar uses the previous-bar mapping. enuUsePreviousBarNative
                        ' also moves the upper dates back to previous trade dates.
                        Return GetEntryFilterDataPreviousBar(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression, moIndicator.TimeframeMethod = enuHigherTimeframesMethod.enuUsePreviousBarNative, afLongIndicator, afShortIndicator, bSeperateArrays)
                    End If
                ElseIf bIsPeriodicityLower Then
                    ' Here the levels returned as upper lie below the chart; they are passed into
                    ' the lower-timeframe helper's nLower parameters.
                    Return GetEntryFilterDataLowerTimeframe(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
                ElseIf bIsCalculatedTimeFrame Then
                    ' Reached only when the base level equals the chart's exactly, for example
                    ' "h2d" on a 2-day chart.
                    Return GetEntryFilterDataCalculatedTimeFrame(oDP, oIndicators, nUpperPeriodicity, nUpperCompression, nBasePeriodicity, nBaseCompression, afLongIndicator, afShortIndicator, bSeperateArrays)
                End If
            End If

            ' Reached when no timeframe is set, or when the target sits at the chart's level
            ' without being a calculated timeframe.
            If mbGetBarNum Then
                Return GetBarNums(oDP, afLongIndicator, afShortIndicator, bSeperateArrays)
            Else
                Return moIndicator.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)
            End If
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' A plain forward. AdjustPlotIndicator calls GetCustomScale on the indicator it creates, not
    ''' on this wrapper.
    ''' </summary>
    Public Overrides Function GetCustomScale(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afMin() As Single, ByRef afMax() As Single) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try
            Return moIndicator.GetCustomScale(oDP, oIndicators, afMin, afMax)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Upper-timeframe mapping for enuUseCurrentBar. CalcDPOffset assigns every chart bar an
    ''' offset. For each distinct offset the method builds one child data period at the upper level
    ''' and runs the inner indicator once. Each chart bar then takes the value of the child bar that
    ''' FindRecordByDate finds for its date.
    ''' </summary>
    Private Function GetEntryFilterDataDynamic(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nUpperPeriodicity As EldeLin.enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As EldeLin.enuPeriodicity, ByVal nUpperBaseCompression As Short, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim nPriceOffset As Integer

        Dim oCurrDP As COTDPBase
        Dim oValues As CIndicatorValues
        ' Cache keyed by offset, so chart bars sharing an offset reuse one child DP and one
        ' indicator run. Ten bars spread over offsets 0 and 1 cost two runs.
        Dim oDPValues As New Dictionary(Of Integer, CIndicatorValues)

        ' For every record of the original data period...
        Dim oBaseDP As COTDPBase = DirectCast(oDP, COTDPBase)
        ' Describes the upper base level and is used only to compute offsets, so it is built once
        ' outside the loops.
        Dim oBasePeriod As New OSUtility.CPeriod(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, String.Empty)

        ' The first pass fills the cache. The second pass below repeats the offset calculation
        ' rather than storing it per bar, so both passes must compute it the same way.
        For nPriceLoop As Integer = 0 To oDP.NumRec - 1

            ' calculate the offset for the dynamic data period corresponding to the specific price record
            nPriceOffset = OSUtility.CStrategyBlockUtils.CalcDPOffset(oBaseDP, oDP.Date(nPriceLoop), oBasePeriod, True)

            ' An offset whose child computation failed is not stored. It is tried again for each
            ' later bar with the same offset, and its bars stay at 0 in the second pass.
            If _
                Not oDPValues.ContainsKey(nPriceOffset) Then
                ' if we didn't already calculated the indicator for this offset, create the required price data period
                oCurrDP = DirectCast(oBaseDP.CreateChildDP(nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, nPriceOffset, True), EldeLin.COTDPBase)

                oValues = New CIndicatorValues

                ' then calculate the indicator values over it (notice the array is empty at the beginning)

                If mbGetBarNum OrElse moIndicator.GetEntryFilterData(oCurrDP, oIndicators, oValues.LongValues, oValues.ShortValues, oValues.SeparateArrays) Then
                    ' and save the output (assuming the output array was not empty)
                    bSeperateArrays = oValues.SeparateArrays

                    ' bSeperateArrays ends up as the flag of the last successful run and is
                    ' applied to every offset.
                    oValues.DP = oCurrDP
                    oDPValues.Add(nPriceOffset, oValues)
                End If
            End If
        Next nPriceLoop

        ' Also covers an empty oDP, where the loop never runs.
        If oDPValues.Count = 0 Then Return False

        ' create the final array that will contain the full output array
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        ' for every record of the original data period...
        For nPriceLoop As Integer = 0 To oDP.NumRec - 1

            ' calculate the offset for the dynamic data period corresponding to the specific price record
            nPriceOffset = OSUtility.CStrategyBlockUtils.CalcDPOffset(oBaseDP, oDP.Date(nPriceLoop), oBasePeriod, True)

            ' check if its corresponding dynamic data period is present (it should)
            If oDPValues.TryGetValue(nPriceOffset, oValues) Then
                ' find the bar whose date includes the original price bar time
                Dim oNewDP As EldeLin.COTDPBase = DirectCast(oValues.DP, EldeLin.COTDPBase)
                ' Index into the child DP for this chart bar. A negative or out-of-range result
                ' leaves both outputs at 0 for the bar, since ReDim zero-fills.
                Dim nNewIdx As Integer = oNewDP.FindRecordByDate(oDP.Date(nPriceLoop))
                If nNewIdx >= 0 AndAlso nNewIdx < oNewDP.NumRec Then
                    ' and copy the indicator value
                    afLongIndicator(nPriceLoop) = If(mbGetBarNum, nNewIdx, oValues.LongValues(nNewIdx))
                    ' In bar-number mode both outputs hold the child index nNewIdx as a Single.
                    If bSeperateArrays Then
                        afShortIndicator(nPriceLoop) = If(mbGetBarNum, nNewIdx, oValues.ShortValues(nNewIdx))
                    Else
                        afShortIndicator(nPriceLoop) = afLongIndicator(nPriceLoop)
                    End If
                End If
            End If
        Next nPriceLoop

        Return True

    End Function

    ''' <summary>
    ''' Upper-timeframe mapping for every method except enuUseCurrentBar. It computes the inner
    ''' indicator once over a whole upper-level data period. It then walks chart bars and upper bars
    ''' together so each chart bar gets the value of the latest upper bar dated at or before it.
    ''' Chart bars earlier than the first upper bar are marked with Single.MinValue.
    ''' </summary>
    Private Function GetEntryFilterDataPreviousBar(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nUpperPeriodicity As EldeLin.enuPeriodicity, _
                                                   ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As EldeLin.enuPeriodicity, ByVal nUpperBaseCompression As Short, _
                                                   ByVal bUseNativeTimeframe As Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim dpUpper As COTDPBase

        If bUseNativeTimeframe Then
            ' enuUsePreviousBarNative path. It takes the data period already at the upper level and builds a child
            ' from offset 0 with the upper base settings. It then moves each child date back to
            ' the previous trade date given by the chart's TradePeriodPC, before the dates are
            ' matched to chart bars.
            dpUpper = DirectCast(DirectCast(DirectCast(oDP, COTDPBase).GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nUpperPeriodicity, nUpperCompression), EldeLin.COTDPBase).CreateChildDP(nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, 0, True), COTDPBase)
            For nNumRecLoop As Integer = 0 To dpUpper.NumRec - 1
                dpUpper.SetDate(nNumRecLoop, DirectCast(oDP, COTDPBase).TradePeriodPC.PrevTradeDate(dpUpper.Date(nNumRecLoop)))
            Next
        Else
            ' Default path: an aligned data period built from oDP, with the upper base periodicity
            ' and compression given for both level pairs and enuAlign as the method.
            dpUpper = DirectCast(DirectCast(oDP, COTDPBase).CreateAlignedDP(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, enuHigherTimeframesMethod.enuAlign), COTDPBase)
        End If

        ' In bar-number mode the inner indicator is skipped, and the loop below stores upper bar
        ' indexes instead.
        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(dpUpper, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Return False

        ' for the records of the lower period that do not have an aligned record in the higher period (mostly at the start of the file)...
        ' fill the date alignment with the latest confirmed value
        If oDP.Periodicity <> dpUpper.Periodicity OrElse oDP.Compression <> dpUpper.Compression Then
            ' Fresh zero-filled arrays the length of the chart. Chart bars that are never assigned
            ' keep 0 until the final loop.
            Dim afLastLong(oDP.NumRec - 1) As Single, afLastShort(oDP.NumRec - 1) As Single
            Dim adNewDates() As Date = dpUpper.ArrDate
            Dim adOriDates() As Date = oDP.ArrDate
            Dim nStart As Integer

            ' nStart is the first chart bar dated on or after the first upper bar. If there is
            ' none, the For leaves it at NumRec and no mapping happens. dpUpper needs at least one
            ' record, since adNewDates(0) is read.
            For nStart = 0 To oDP.NumRec - 1
                If adOriDates(nStart) >= adNewDates(0) Then
                    Exit For
                End If
            Next

            ' Walk example: with upper dates [d1, d3, d5] and chart dates [d0 .. d6], nStart is 1.
            ' Bars 1-2 take upper 0, bars 3-4 take upper 1, bars 5-6 take upper 2, and bar 0 stays
            ' 0.
            Dim nNewLoop As Integer = 0
            For x As Integer = nStart To oDP.NumRec - 1
                ' On the last upper bar, every remaining chart bar dated at or after it takes its
                ' value, and the walk ends.
                If nNewLoop + 1 >= dpUpper.NumRec Then
                    For y As Integer = x To oDP.NumRec - 1
                        ' Take the values of the last record of the new dp for every subsequent record of the original dp
                        If adOriDates(y) >= adNewDates(nNewLoop) Then
                            afLastShort(y) = If(mbGetBarNum, nNewLoop, afShortIndicator(nNewLoop))
                            afLastLong(y) = If(mbGetBarNum, nNewLoop, afLongIndicator(nNewLoop))
                        End If
                    Next
                    Exit For
                Else
                    For y As Integer = x To oDP.NumRec - 1
                        ' A chart bar reaching the next upper bar's date moves nNewLoop on. x -= 1
                        ' cancels the outer Next's increment, so the walk resumes at this same
                        ' chart bar, which can advance nNewLoop again if it skips several upper
                        ' bars.
                        If adOriDates(y) >= adNewDates(nNewLoop + 1) Then
                            nNewLoop += 1
                            x -= 1
                            Exit For
                        Else
                            afLastShort(y) = If(mbGetBarNum, nNewLoop, afShortIndicator(nNewLoop))
                            afLastLong(y) = If(mbGetBarNum, nNewLoop, afLongIndicator(nNewLoop))
                            ' Keeps x in step with y, so that after a break x points at the bar
                            ' that stopped the inner loop.
                            x += 1
                        End If
                    Next
                End If
            Next

            ' The mapped arrays replace the caller's ByRef arrays. In bar-number mode they hold
            ' upper indexes as Single.
            afLongIndicator = afLastLong
            afShortIndicator = afLastShort

            ' and remove the latest values of the new dp when there is not a record of the original dp for it
            For nLoop As Integer = 0 To oDP.NumRec - 1
                ' Starting from the first bar, while both values are exactly 0 they are set to
                ' Single.MinValue, which equals -Single.MaxValue, the value AdjustPlotIndicator
                ' treats as missing. The loop stops at the first bar where either value is
                ' non-zero. A leading value of exactly 0, including bar index 0 in bar-number
                ' mode, is converted too.
                If Not afLongIndicator(nLoop) = 0 Or Not afShortIndicator(nLoop) = 0 Then Exit For
                If afLongIndicator(nLoop) = 0.0R Then
                    afLongIndicator(nLoop) = System.Single.MinValue
                End If

                If afShortIndicator(nLoop) = 0.0R Then
                    afShortIndicator(nLoop) = System.Single.MinValue
                End If
            Next

        End If

        Return True

    End Function

    Private Function GetEntryFilterDataPreviousBar_V1(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nUpperPeriodicity As EldeLin.enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As EldeLin.enuPeriodicity, ByVal nUpperBaseCompression As Short, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim oBaseDP As EldeLin.COTDPBase = DirectCast(oDP, EldeLin.COTDPBase)
        Dim oUpperDP As EldeLin.CNSDPBase = DirectCast(oDP, EldeLin.COTDPBase).CreateAlignedDP(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, EldeLin.enuHigherTimeframesMethod.enuAlign)

        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(oUpperDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Return False

        If oBaseDP.Periodicity <> oUpperDP.Periodicity OrElse oBaseDP.Compression <> oUpperDP.Compression Then
            Dim afTempLong(oBaseDP.NumRec - 1) As Single, afTempShort(oBaseDP.NumRec - 1) As Single
            Dim nNewLoop As Integer

            ' for the records of the lower period that do not have an aligned record in the higher period (mostly at the start of the file)...
            ' fill the date alignment with the latest confirmed value
            For nLoop1 As Integer = 0 To oBaseDP.NumRec - 1
                nNewLoop = oUpperDP.FindRecordByDate(oBaseDP.Date(nLoop1))

                If nNewLoop < 0 Then
                    If nLoop1 > 0 Then
                        afTempLong(nLoop1) = afTempLong(nLoop1 - 1)
                        afTempShort(nLoop1) = afTempShort(nLoop1 - 1)
                    End If
                    Continue For
                End If

                For nLoop2 As Integer = nLoop1 To oBaseDP.NumRec - 1
                    If oUpperDP.Date(nNewLoop) <= oBaseDP.Date(nLoop2) Then
                        afTempShort(nLoop2) = If(mbGetBarNum, nNewLoop, afShortIndicator(nNewLoop))
                        afTempLong(nLoop2) = If(mbGetBarNum, nNewLoop, afLongIndicator(nNewLoop))
                    Else
                        Exit For
                    End If
                Next
            Next

            afLongIndicator = afTempLong
            afShortIndicator = afTempShort

            ' and remove the latest values of the new dp when there is not a record of the original dp for it
            For nLoop As Integer = 0 To oDP.NumRec - 1
                If Not afLongIndicator(nLoop) = 0 Or Not afShortIndicator(nLoop) = 0 Then Exit For
                If afLongIndicator(nLoop) = 0.0R Then
                    afLongIndicator(nLoop) = System.Single.MinValue
                End If

                If afShortIndicator(nLoop) = 0.0R Then
                    afShortIndicator(nLoop) = System.Single.MinValue
                End If
            Next

        End If

        Return True
    End Function

    ''' <summary>
    ''' Mapping for a target below the chart. It fetches the lower-level data period from oDP and
    ''' runs the inner indicator on it. Each chart bar then takes the value of the lower record that
    ''' FindRecordByDate returns for one minute before the next chart bar's trade date.
    ''' </summary>
    Private Function GetEntryFilterDataLowerTimeframe(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nLowerPeriodicity As EldeLin.enuPeriodicity, ByVal nLowerCompression As Short, ByVal nLowerBasePeriodicity As EldeLin.enuPeriodicity, ByVal nLowerBaseCompression As Short, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim dpBase As COTDPBase = DirectCast(oDP, COTDPBase)
        ' GetDP with timeframe confirmation supplies the lower-level data period. Nothing, or an
        ' empty one, ends the call with False.
        Dim dpLower As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nLowerPeriodicity, nLowerCompression)

        If dpLower Is Nothing OrElse dpLower.NumRec = 0 Then
            Return False
        ElseIf Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(dpLower, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then
            Return False
        End If

        ' check if the lower tf dp and base dp are not aligned
        If dpBase.Periodicity <> dpLower.Periodicity OrElse dpBase.Compression <> dpLower.Compression Then
            Dim dtNext As Date
            Dim dtOriLowerPos As Date
            Dim nLowerPos As Integer
            ' Output arrays sized to the chart, not to the lower data period, so callers always
            ' get one value per chart bar.
            Dim afTempLong(dpBase.NumRec - 1) As Single, afTempShort(dpBase.NumRec - 1) As Single

            ' synchronize the values (for records of the lower tf not present in the base dp or for the latest records that are still not confirmed)
            For nBaseIdx As Integer = 0 To dpBase.NumRec - 1
                ' Example: for a daily chart bar, dtNext is the next trade date from the chart's
                ' TradePeriodPC. One minute earlier, passed through the lower DP's MakeTradeDate,
                ' is the instant looked up in the lower data period.
                dtNext = dpBase.TradePeriodPC.NextTradeDate(dpBase.Date(nBaseIdx))
                dtOriLowerPos = CType(dpLower, COTDPBase).TradePeriodPC.MakeTradeDate(dtNext.AddMinutes(-1))
                nLowerPos = dpLower.FindRecordByDate(dtOriLowerPos)
                ' With no lower record, the previous chart bar's value is carried forward; bar 0
                ' stays 0.
                If nLowerPos < 0 Then
                    If nBaseIdx > 0 Then
                        afTempLong(nBaseIdx) = afTempLong(nBaseIdx - 1)
                        afTempShort(nBaseIdx) = afTempShort(nBaseIdx - 1)
                    End If
                    Continue For
                Else
                    ' Bar-number mode stores the lower index nLowerPos instead of the indicator
                    ' value.
                    afTempShort(nBaseIdx) = If(mbGetBarNum, nLowerPos, afShortIndicator(nLowerPos))
                    afTempLong(nBaseIdx) = If(mbGetBarNum, nLowerPos, afLongIndicator(nLowerPos))
                End If
            Next nBaseIdx

            afLongIndicator = afTempLong
            afShortIndicator = afTempShort

            ' and remove the latest values of the new dp when there is not a record of the original dp for it
            For nLoop As Integer = 0 To dpBase.NumRec - 1
                ' Same leading-zero marking as in GetEntryFilterDataPreviousBar: zeros become
                ' Single.MinValue until the first non-zero value.
                If Not afLongIndicator(nLoop) = 0 Or Not afShortIndicator(nLoop) = 0 Then Exit For
                If afLongIndicator(nLoop) = 0.0R Then
                    afLongIndicator(nLoop) = System.Single.MinValue
                End If

                If afShortIndicator(nLoop) = 0.0R Then
                    afShortIndicator(nLoop) = System.Single.MinValue
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Calculated timeframe from an H prefix. It builds a child data period at the enuPeriodMinutes level
    ''' from the base level, computes the indicator on it, and carries the values onto the chart's
    ''' bars.
    ''' </summary>
    Private Function GetEntryFilterDataCalculatedTimeFrame(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nCalcPeriodicity As EldeLin.enuPeriodicity, ByVal nCalcCompression As Short, ByVal nCalcBasePeriodicity As EldeLin.enuPeriodicity, ByVal nCalcBaseCompression As Short, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Keeps the chart's data period for the final alignment, since oDP may be replaced just
        ' below.
        Dim dpBase As COTDPBase = DirectCast(oDP, COTDPBase)

        ' adapt the original dp if needed (if it has to be aggregated)
        If oDP.Periodicity <> nCalcBasePeriodicity OrElse oDP.Compression <> nCalcBaseCompression Then
            ' Reaggregates oDP to the base periodicity with nCalcCompression, which is 1 for an H
            ' timeframe. A Nothing result ends the call.
            oDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nCalcBasePeriodicity, nCalcCompression)
            If oDP Is Nothing Then Return False
        End If

        ' create the dp to retrieve the needed info and calculate it
        Dim dpLower As CNSDPBase = DirectCast(oDP, COTDPBase).CreateChildDP(nCalcPeriodicity, nCalcCompression, nCalcBasePeriodicity, nCalcBaseCompression, 0, False)
        ' The child at the calculated level (enuPeriodMinutes with its compression) is built from
        ' offset 0 over the base data period. Bar-number mode skips the inner run.
        If Not mbGetBarNum AndAlso Not moIndicator.GetEntryFilterData(dpLower, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Return False

        ' check if the agg dp and base dp are not aligned
        If dpBase.Periodicity <> nCalcBasePeriodicity OrElse dpBase.Compression <> nCalcCompression Then
            ' Alignment runs when the chart differs from the base periodicity with
            ' nCalcCompression. For "h2d" on a 2-day chart that is daily 2 against daily 1, so it
            ' runs. For "hd" on a 1-day chart both are daily 1, and the child's arrays are
            ' returned as they are.
            Dim afTempLong(dpBase.NumRec - 1) As Single, afTempShort(dpBase.NumRec - 1) As Single
            Dim nNewLoop As Integer

            ' synchronize the values (for records of the aggregated tf not present in the base dp or for the latest records that are still not confirmed)
            For nLoop1 As Integer = 0 To dpBase.NumRec - 1
                ' Looks up each chart bar's date in the child. A miss carries the previous bar's
                ' value forward, and bar 0 stays 0.
                nNewLoop = dpLower.FindRecordByDate(dpBase.Date(nLoop1))

                If nNewLoop < 0 Then
                    If nLoop1 > 0 Then
                        afTempLong(nLoop1) = afTempLong(nLoop1 - 1)
                        afTempShort(nLoop1) = afTempShort(nLoop1 - 1)
                    End If
                    Continue For
                End If

                ' A hit is written forward over every following chart bar dated on or after the
                ' child bar, until a chart bar is earlier. Later hits overwrite these. If lookups
                ' for bars 0-3 give -1, 0, -1, 1, the results are 0, L(0), L(0), L(1).
                For nLoop2 As Integer = nLoop1 To dpBase.NumRec - 1
                    If dpLower.Date(nNewLoop) <= dpBase.Date(nLoop2) Then
                        afTempShort(nLoop2) = If(mbGetBarNum, nNewLoop, afShortIndicator(nNewLoop))
                        afTempLong(nLoop2) = If(mbGetBarNum, nNewLoop, afLongIndicator(nNewLoop))
                    Else
                        Exit For
                    End If
                Next
            Next

            afLongIndicator = afTempLong
            afShortIndicator = afTempShort

            ' and remove the latest values of the new dp when there is not a record of the original dp for it
            For nLoop As Integer = 0 To oDP.NumRec - 1
                ' Same leading-zero marking as the other helpers.
                If Not afLongIndicator(nLoop) = 0 Or Not afShortIndicator(nLoop) = 0 Then Exit For
                If afLongIndicator(nLoop) = 0.0R Then
                    afLongIndicator(nLoop) = System.Single.MinValue
                End If

                If afShortIndicator(nLoop) = 0.0R Then
                    afShortIndicator(nLoop) = System.Single.MinValue
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Parses a fixed timeframe into upper and base periodicity and compression. An optional
    ''' leading H makes the upper level enuPeriodMinutes with compression 1. The rest is an optional count
    ''' followed by a letter code, M, D, W, Q or Y, read after upper-casing. An unknown or missing
    ''' code returns False. Examples: "D" gives enuPeriodDaily and 1 at both levels; "3W" gives enuPeriodWeekly and
    ''' 3 at both; "h2d" gives upper enuPeriodMinutes with 1 and base enuPeriodDaily with 2.
    ''' </summary>
    Private Function ParseTimeframe(ByVal sTimeframe As String, ByRef nPeriodicity As enuPeriodicity, _
                            ByRef nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, _
                            ByRef nBaseCompression As Short) As Boolean

        ' Upper-casing first lets "h2d" and "H2D" parse alike; the letter codes are then compared
        ' in upper case.
        sTimeframe = sTimeframe.ToUpper
        If sTimeframe.StartsWith("H") Then
            nPeriodicity = enuPeriodicity.enuPeriodMinutes
            nCompression = 1
            sTimeframe = sTimeframe.Substring(1)
        Else
            ' -100 and -1 mark the absence of an H prefix. -100 lets the Select below fill the
            ' upper periodicity from the letter, and -1 lets the count set the upper compression.
            nPeriodicity = -100
            nCompression = -1
        End If

        Dim oRE As Regex
        ' At least one character must remain after any H, because Chars(0) is read.
        If Char.IsDigit(sTimeframe.Chars(0)) Then
            ' With a leading digit both groups are expected, as in "3W". The pattern is
            ' unanchored, so the first run of digits followed by letters matches.
            oRE = New Regex("(?<Compression>([0-9]+))(?<Periodicity>([A-Za-z]+))")
        Else
            ' Without a leading digit only letters are captured and any trailing text is ignored,
            ' so "D5" reads as daily with compression 1.
            oRE = New Regex("(?<Periodicity>([A-Za-z]+))")
        End If

        Dim oMatch As Match = oRE.Match(sTimeframe)
        If oMatch.Groups.Count = 0 Then Return False

        Dim sPeriodicity As String = oMatch.Groups("Periodicity").Value
        ' No match leaves the Periodicity group empty and returns False here, as for "3" alone.
        If sPeriodicity = String.Empty Then Return False

        Dim sCompression As String = oMatch.Groups("Compression").Value
        ' No count means compression 1 at both levels, which agrees with the 1 an H prefix sets.
        If sCompression = String.Empty Then
            nCompression = 1
            nBaseCompression = 1
        Else
            ' The upper compression takes the count only when no H prefix set it; the base
            ' compression always takes it. Short.Parse throws for counts above 32767.
            If nCompression <= 0 Then nCompression = Short.Parse(sCompression)
            nBaseCompression = Short.Parse(sCompression)
        End If

        ' The letters must be exactly one of the five codes; "DW" or "MIN" fall to Case Else.
        Select Case sPeriodicity
            Case "M"
                If nPeriodicity = -100 Then
                    nPeriodicity = enuPeriodicity.enuPeriodMonthly
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodMonthly
            Case "D"
                If nPeriodicity = -100 Then
                    nPeriodicity = enuPeriodicity.enuPeriodDaily
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodDaily
            Case "W"
                If nPeriodicity = -100 Then
                    nPeriodicity = enuPeriodicity.enuPeriodWeekly
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodWeekly
            Case "Q"
                If nPeriodicity = -100 Then
                    nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodQuarterly
            Case "Y"
                If nPeriodicity = -100 Then
                    nPeriodicity = enuPeriodicity.enuPeriodYearly
                End If
                nBasePeriodicity = enuPeriodicity.enuPeriodYearly
            Case Else
                Return False
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Chooses line indexes for Plot. The defaults are 0 for lower and the last line for upper. Any
    ''' line whose name contains "UPP" or "LOW", ignoring case, overrides them, with later matches
    ''' winning. With lines "Upper Band", "Middle", "Lower Band" the result is upper 0 and lower 2;
    ''' with a single line both are 0.
    ''' </summary>
    Private Sub GetUpperLowerLineIndexes(ByRef nLowerLine As Integer, ByRef nUpperLine As Integer)

        nLowerLine = 0
        ' With no lines this stays -1, because the loop below does not run.
        nUpperLine = moIndicator.NumLines - 1

        For nIndex As Int32 = 0 To moIndicator.NumLines - 1
            ' A name containing both "UPP" and "LOW" counts as upper only, because of the ElseIf.
            If moIndicator.LineName(nIndex).IndexOf("UPP", StringComparison.OrdinalIgnoreCase) >= 0 Then
                nUpperLine = nIndex
            ElseIf moIndicator.LineName(nIndex).IndexOf("LOW", StringComparison.OrdinalIgnoreCase) >= 0 Then
                nLowerLine = nIndex
            End If
        Next nIndex

    End Sub

    ''' <summary>
    ''' Bar-number output on oDP itself: entry i holds i, so a 4-bar data period gives 0, 1, 2, 3.
    ''' </summary>
    Private Function GetBarNums(ByVal oDP As CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' An empty oDP gives ReDim(-1), a zero-length array, and the method still returns True.
        ReDim afLongIndicator(oDP.NumRec - 1)

        For nCount As Integer = 0 To oDP.NumRec - 1
            afLongIndicator(nCount) = nCount
        Next

        ' The short result is the same array object, not a copy, so a later write through either
        ' name changes both. The False flag below matches that.
        afShortIndicator = afLongIndicator

        bSeperateArrays = False

        Return True

    End Function

#Region " INSIndicator Members "
    ''' <summary>
    ''' INSIndicator entry point. The CType casts need the concrete CNSDPBase and CIndicatorLibBase
    ''' objects behind the interfaces and throw InvalidCastException otherwise, outside any Try.
    ''' </summary>
    Private Overloads Function GetEntryFilterData(ByVal oDP As EldeLin.INSDP, ByVal oIndicators As EldeLin.INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements EldeLin.INSIndicator.GetEntryFilterData
        Return GetEntryFilterData(CType(oDP, EldeLin.CNSDPBase), CType(oIndicators, EldeLin.CIndicatorLibBase), afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

    ''' <summary>
    ''' The interface Plot takes the same route as the override, so interface callers also get the
    ''' timeframe mapping and the custom scale. The four casts throw outside any Try if the objects
    ''' are not the expected classes.
    ''' </summary>
    Private Overloads Sub Plot(ByVal oDP As EldeLin.INSDP, ByVal oIndicators As EldeLin.INSIndicatorLib, ByVal oPlot As EldeLin.IOTSystemPlot, ByVal oSignals As EldeLin.INSVoteLine) Implements EldeLin.INSIndicator.Plot
        Plot(CType(oDP, EldeLin.CNSDPBase), CType(oIndicators, EldeLin.CIndicatorLibBase), CType(oPlot, EldeLin.CSystemPlotExBase), CType(oSignals, EldeLin.CVoteLineBase))
    End Sub
#End Region

#End Region

End Class
