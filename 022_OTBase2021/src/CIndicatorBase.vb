' Defines the abstract base for indicators: it records an indicator type and a few settings, and
' adapts the interface-typed calls from INSIndicator to abstract methods that take concrete base
' classes. The interface's GetEntryFilterData and Plot go through private wrappers, which cast the
' arguments to CNSDPBase, CIndicatorLibBase, CSystemPlotExBase and CVoteLineBase. Each wrapper
' calls AdjustDP first and reaches the derived override only when AdjustDP returns True.
' InitializeIndicator must run before IndicatorType returns anything other than the enum's default
' value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase
    Implements INSIndicator

    ''' <summary>
    ''' Written only by the two-argument InitializeIndicator and read by IndicatorType.
    ''' </summary>
    Private mnIndicatorType As enuIndicatorType
    Private mbSeparate As Boolean
    ''' <summary>
    ''' Holds the CustomScale text as given and is Nothing until it is set.
    ''' </summary>
    Private msCustomScale As String

    ''' <summary>
    ''' Derived classes implement this, and INSIndicator callers reach it through
    ''' INSIndicator_GetEntryFilterData once AdjustDP has succeeded.
    ''' </summary>
    Public MustOverride Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Public MustOverride Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
    ''' <summary>
    ''' Stores the type and the signals flag, and the one-argument overload also ends here.
    ''' </summary>
    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType, ByVal bSignalsBased As Boolean) Implements INSIndicator.InitializeIndicator
        Dim sNativeStack As String = String.Empty

        Try

            mnIndicatorType = nIndiType

            mbSignalsBased = bSignalsBased

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Same as the two-argument form with bSignalsBased forced to False.
    ''' </summary>
    Public Overridable Sub InitializeIndicator(ByVal nIndiType As enuIndicatorType)
        Dim sNativeStack As String = String.Empty

        Try


            InitializeIndicator(nIndiType, False)

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides, so a call through an Object reference, as a default-comparer
    ''' hash collection makes, still uses Object.GetHashCode.
    ''' </summary>
    Public Overridable Shadows Function GetHashCode() As Integer
        Dim sNativeStack As String = String.Empty

        Try


            ' The key is the base ToString followed by each parameter's CStr text and then the
            ' symbol, for example "X" with parameters 14 and 2.5 and symbol "AB" gives "X142.5AB".
            Dim sRet As String = MyBase.ToString
            Dim lIndex As Integer
            For lIndex = 0 To NumParameters - 1 Step 1
                sRet = sRet & CStr(ParameterValue(lIndex))
            Next

            ' A Nothing, empty or all-blank symbol adds nothing to the key.
            If (msSymbol IsNot Nothing) AndAlso (msSymbol.Trim.Length > 0) Then
                sRet = sRet & msSymbol
            End If

            GetHashCode = sRet.GetHashCode

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & _
                vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Only the getter is wrapped in the logging filter, and the setter stores the value directly.
    ''' </summary>
    Public Overridable Property SeparateArrays() As Boolean Implements INSIndicator.SeparateArrays
        Get
            Dim sNativeStack As String = String.Empty
            Try


                SeparateArrays = mbSeparate

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSeparate = Value
        End Set
    End Property

    ''' <summary>
    ''' The base implementation returns False and leaves afMin and afMax as passed, so derived
    ''' classes override this to supply a scale.
    ''' </summary>
    Public Overridable Function GetCustomScale(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afMin() As Single, ByRef afMax() As Single) As Boolean
        Dim sNativeStack As String = String.Empty
        Try

            Return False

        Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

#Region "Wrapper functions for interface function arguments changes"
    Private Function INSIndicator_GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean Implements INSIndicator.GetEntryFilterData
        Dim oNSDP As CNSDPBase
        ' CType on an interface reference throws InvalidCastException when the object does not
        ' derive from CNSDPBase.
        oNSDP = CType(oDP, CNSDPBase)
        ' When AdjustDP fails, the filter data is reported as unavailable and the override is
        ' never called.
        If Not AdjustDP(oNSDP) Then Return False
        INSIndicator_GetEntryFilterData = GetEntryFilterData(oNSDP, CType(oIndicators, CIndicatorLibBase), afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

    Private Sub INSIndicator_Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine) Implements INSIndicator.Plot
        Dim oNSDP As CNSDPBase
        oNSDP = CType(oDP, CNSDPBase)
        ' Same gate as GetEntryFilterData: if AdjustDP fails, nothing is plotted.
        If Not AdjustDP(oNSDP) Then Exit Sub
        Plot(oNSDP, CType(oIndicators, CIndicatorLibBase), CType(oPlot, CSystemPlotExBase), CType(oSignals, CVoteLineBase))
    End Sub

#End Region

#Region "INSIndicator implementation"
    Public ReadOnly Property IndicatorType() As enuIndicatorType Implements INSIndicator.IndicatorType
        Get
            Dim sNativeStack As String = String.Empty
            Try


                IndicatorType = mnIndicatorType

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property
#End Region

#Region "IPlottable implementation"
    ''' <summary>
    ''' Fixed for every indicator, so plot consumers can tell indicators from other plottables.
    ''' </summary>
    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Dim sNativeStack As String = String.Empty
            Try


                PlotType = enuPlotType.enuPlotTypeIndicator

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property
#End Region

#Region "CIndicatorBase members"
    ''' <summary>
    ''' Plain storage for the interface's CustomScale, with no parsing or validation here.
    ''' </summary>
    Public Property CustomScale() As String _
        Implements INSIndicator.CustomScale
        Get
            Dim sNativeStack As String = String.Empty
            Try


                CustomScale = msCustomScale

            Catch exn As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

                LogError(exn, Err.Number, Err.Description, exn.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
        Set(ByVal Value As String)
            msCustomScale = Value
        End Set
    End Property

#End Region

End Class
