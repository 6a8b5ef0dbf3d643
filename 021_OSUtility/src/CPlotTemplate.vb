' Holds the settings for one plot slot: the plotter program id, the plot type, the chart zone, the
' tab position, the scale text and the plottable object it draws. Values arrive through a
' constructor, either Initialize overload or the property setters. Reset returns an existing
' instance to an empty state for a given plot type. ProgName is derived from ProgID the first time
' it is read and then kept, so the two can drift apart if ProgID changes later without the name
' being cleared. Clone builds a new template from the current fields but advances SubProgId by
' one.
Option Strict On
Option Explicit On

Partial Public Class CPlotTemplate
    Implements ICloneable
    Private mnType As EldeLin.enuPlotType   'value from enuPlotType
    Private msProgID As String       ' ProgId of plotter
    ''' <summary>
    ''' Only the reference is held, and Clone hands the same object to the new template, so both
    ''' templates point at one plottable.
    ''' </summary>
    Private moPlottable As EldeLin.INSPlottable
    Private mnPlotArea As EldeLin.enuPCDChartZone
    Private mnTabIndex As Integer
    ''' <summary>
    ''' Cache behind ProgName. It stays Nothing until ProgName is read with a dotted ProgID or is
    ''' set directly, and Reset sets it back to Nothing so it is derived again.
    ''' </summary>
    Private msProgName As String
    ''' <summary>
    ''' The short Initialize overload sets this to 0, and every Clone raises it by one, so a clone
    ''' of a clone of a template with 0 carries 2.
    ''' </summary>
    Private mnSubProgId As Integer
    Private msScale As String

    ''' <summary>
    ''' Leaves every field at its default: strings are Nothing, numbers and enums are 0 and there is
    ''' no plottable, so ProgName returns Nothing until ProgID is set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Delegates to the full Initialize overload, so construction and later re-initialisation
    ''' assign the fields in one place.
    ''' </summary>
    Public Sub New(ByVal nPlotArea As EldeLin.enuPCDChartZone, ByVal nType As EldeLin.enuPlotType, ByVal oPlottable As EldeLin.INSPlottable, ByVal sProgID As String, ByVal nSubProgId As Integer, ByVal nTabIndex As Integer, ByVal sScale As String)
        Initialize(nPlotArea, nType, oPlottable, sProgID, nSubProgId, nTabIndex, sScale)
    End Sub

    ''' <summary>
    ''' For callers without a sub-program id or tab index; both are passed to the full overload as
    ''' 0.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal nPlotArea As EldeLin.enuPCDChartZone, ByVal nType As EldeLin.enuPlotType, ByVal oPlottable As EldeLin.INSPlottable, ByVal sProgID As String, ByVal sScale As String)
        Const cProc As String = "Initialize"
        Dim sNativeExceptionMsg As String = String.Empty

        ' Exceptions are caught only when the native-exception filter accepts them; those are
        ' logged and swallowed, so the caller sees a normal return. The same pattern guards every
        ' member in this class.
        Try
            With Me
                .Initialize(nPlotArea, nType, oPlottable, sProgID, 0, 0, sScale)
            End With
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites every field except msProgName, so a name already cached from an earlier ProgID is
    ''' kept and ProgName may no longer match the new ProgID.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal nPlotArea As EldeLin.enuPCDChartZone, ByVal nType As EldeLin.enuPlotType, ByVal oPlottable As EldeLin.INSPlottable, ByVal sProgID As String, ByVal nSubProgId As Integer, ByVal nTabIndex As Integer, ByVal sScale As String)
        Const cProc As String = "Initialize"
        Dim sNativeExceptionMsg As String = String.Empty

        Try
            With Me
                .mnType = nType
                .msProgID = sProgID
                .moPlottable = oPlottable
                .mnPlotArea = nPlotArea
                .mnTabIndex = nTabIndex
                .mnSubProgId = nSubProgId
                .msScale = sScale
            End With
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Sub
    Public Property Type() As EldeLin.enuPlotType
        Get
            Const cProc As String = "(Get)Type"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                Type = Me.mnType
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal nType As EldeLin.enuPlotType)
            Me.mnType = nType
        End Set
    End Property
    ''' <summary>
    ''' Setting ProgID does not clear the cached ProgName; call Reset or set ProgName to Nothing
    ''' first if the name should follow the new id.
    ''' </summary>
    Public Property ProgID() As String
        Get
            Const cProc As String = "(Get)ProgID"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                ProgID = Me.msProgID
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal sProgID As String)
            Me.msProgID = sProgID
        End Set
    End Property

    Public Property ProgName() As String
        Get
            Const cProc As String = "(Get)ProgName"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                ' A name is derived only when none is cached: the text after the first dot of
                ' ProgID is stored and returned on later reads. For example "Prog.Plotter" gives
                ' "Plotter", and "A.B.C" gives "B.C" because IndexOf finds the first dot.
                If Me.msProgName Is Nothing Then
                    ' A Nothing ProgID leaves the name Nothing. An empty ProgID, as Reset leaves
                    ' it, has no dot and gives the same result.
                    If Not Me.msProgID Is Nothing Then
                        ' ProgId is of the form "ProgramName.PlotterName"
                        ' extract the plotter name
                        If Me.msProgID.IndexOf(".") <> -1 Then
                            ' If ProgID has no dot, nothing is cached, so the getter returns
                            ' Nothing and tries again on every read.
                            Me.msProgName = Me.msProgID.Substring(Me.msProgID.IndexOf(".") + 1)
                        End If
                    End If
                End If
                ProgName = Me.msProgName
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal sProgName As String)
            ' A name set here takes the place of the derived one; setting Nothing makes the next
            ' read derive it again from ProgID.
            Me.msProgName = sProgName
        End Set
    End Property

    Public Property Plottable() As EldeLin.INSPlottable
        Get
            Const cProc As String = "(Get)Plottable"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                Plottable = Me.moPlottable
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal oPlottable As EldeLin.INSPlottable)
            ' Only the reference is stored, so changes made through the object are seen by every
            ' template that holds it.
            Me.moPlottable = oPlottable
        End Set
    End Property
    Public Property PlotArea() As EldeLin.enuPCDChartZone
        Get
            Const cProc As String = "(Get)PlotArea"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                PlotArea = Me.mnPlotArea
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal nPlotArea As EldeLin.enuPCDChartZone)
            Me.mnPlotArea = nPlotArea
        End Set
    End Property
    Public Property SubProgId() As Integer
        Get
            Const cProc As String = "(Get)SubProgId"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                SubProgId = Me.mnSubProgId
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal nSubProgId As Integer)
            Me.mnSubProgId = nSubProgId
        End Set
    End Property
    Public Property TabIndex() As Integer
        Get
            Const cProc As String = "(Get)TabIndex"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                TabIndex = Me.mnTabIndex
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal nTabIndex As Integer)
            Me.mnTabIndex = nTabIndex
        End Set
    End Property
    ''' <summary>
    ''' Scale is free text. Reset stores an empty string here, while a new default instance holds
    ''' Nothing.
    ''' </summary>
    Public Property Scale() As String
        Get
            Const cProc As String = "(Get)Scale"
            Dim sNativeExceptionMsg As String = String.Empty

            Try
                Scale = Me.msScale
            Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
                EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
            End Try
        End Get
        Set(ByVal sScale As String)
            Me.msScale = sScale
        End Set
    End Property

    ''' <summary>
    ''' Clears every value except the plot type, which is set to nType. msProgName is cleared too.
    ''' </summary>
    Public Sub Reset(ByVal nType As EldeLin.enuPlotType)
        Const cProc As String = "Reset"
        Dim sNativeExceptionMsg As String = String.Empty

        Try
            With Me
                .mnType = nType
                ' ProgID becomes an empty string rather than Nothing. With msProgName also
                ' cleared, a later ProgName read finds no dot and returns Nothing.
                .msProgID = ""
                .moPlottable = Nothing
                .mnPlotArea = EldeLin.enuPCDChartZone.enuChartZoneNone
                .mnSubProgId = 0
                .mnTabIndex = 0
                .msScale = String.Empty
                .msProgName = Nothing
            End With
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Object as ICloneable requires, so callers cast the result back to CPlotTemplate. If
    ''' a filtered exception is caught, the result is Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Const cProc As String = "Clone"
        Dim sNativeExceptionMsg As String = String.Empty

        Try
            With Me
                ' Arguments follow the full constructor's order: area, type, plottable, id,
                ' sub-id, tab, scale. SubProgId is passed one higher, so cloning a template with 3
                ' yields one with 4. msProgName is not passed, so the clone derives its own name
                ' from ProgID on the first read.
                Clone = New CPlotTemplate(.mnPlotArea, .mnType, .moPlottable, .msProgID, .mnSubProgId + 1, .mnTabIndex, .msScale)
            End With
        Catch xGeneralException As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionMsg)
            EldeLin.modOTError.LogError(xGeneralException, Err.Number, Err.Description, xGeneralException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionMsg, False)
        End Try
    End Function
End Class
