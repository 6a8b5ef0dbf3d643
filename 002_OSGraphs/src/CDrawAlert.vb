' Implements an alert chart tool: a line segment between two points whose X values are kept as the
' offsets that ConvertDateToTBO returns, whose Y values are prices, and which carries a small icon
' next to point 1. The host calls Initialize with the picture and data provider (moDP), then Draw,
' and sends clicks and drags through MouseDown, MouseMove and MouseUp. Those handlers use
' DoSelection to hit-test the end boxes or the line, and redraw with an XOR pen while dragging so
' that a second draw erases the first. Persistent state lives in the CDrawSettingsAlert object:
' GetSettings turns the X offsets into dates before serializing, and SetSettings or Initialize
' turn saved dates back into offsets. Option Strict Off lets the Object values in SetProperties be
' assigned to typed settings fields by implicit conversion.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSGraphs.modGraphMain
Imports OSUtility.modGraphUtils


''' <summary>
''' Exposes the class to COM under these class and interface GUIDs, so changing them breaks any
''' existing COM registration of the tool.
''' </summary>
<ComClass("2DB97982-932A-4210-AE8B-CA21123D8C71", "9665F74C-4AA1-4264-9E33-ADC048D4847B")> _
Public Class CDrawAlert
    Inherits CGraphBase

    ''' <summary>
    ''' Drawing surface given to Initialize; every coordinate conversion and draw call goes through
    ''' it, and the public entry points exit early while it is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture
    ''' <summary>
    ''' Texture handle passed to InitTexture just before each icon draw in Draw.
    ''' </summary>
    Private mlAlertTexture As Integer

    ''' <summary>
    ''' False until the tool has a placed line, either from a first left click in MouseDown or from
    ''' loaded settings with nonzero dates; while False, DoSelection reports point 2 for any click
    ''' so the first drag stretches the second endpoint away from the click.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True from a left-button MouseDown that hit the tool until MouseUp; while True, Draw and
    ''' DrawSelection use the XOR pen and the icon is not drawn.
    ''' </summary>
    Private mbMouseIn As Boolean
    ''' <summary>
    ''' Which part the current drag moves; set in MouseDown and cleared in MouseUp.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' Current endpoints in user units. The Orig copies are taken at MouseDown so that MouseUp can
    ''' tell whether the drag changed anything and only then call GraphChange.
    ''' </summary>
    Private mfX1, mfX2, mfY1, mfY2, mfX1Orig, mfX2Orig, mfY1Orig, mfY2Orig As Single
    ''' <summary>
    ''' Last mouse position in user units; a whole-line drag moves both points by the change from
    ''' this position and then updates it.
    ''' </summary>
    Private mfX, mfY As Single
    ''' <summary>
    ''' Viewport from the last Draw or MouseDown, reused by the mouse handlers when they redraw
    ''' without being given one.
    ''' </summary>
    Private mfOri_X, mfOri_Y, mfWidth, mfHeight As Single

    ''' <summary>
    ''' Created in the constructor, so it is available to every member even before Initialize or
    ''' SetSettings run.
    ''' </summary>
    Private moSettings As CDrawSettingsAlert

    ''' <summary>
    ''' Result of DoSelection: the box at either endpoint, or the line body, which moves both points
    ''' together.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectAll = 3
    End Enum

    ''' <summary>
    ''' Returns "CDrawAlerts: " followed by the data provider's symbol, or only the prefix when no
    ''' data provider is set.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNative As String = String.Empty

            Try
                Dim Name_Renamed As String
                Name_Renamed = "CDrawAlerts: "
                If Not moDP Is Nothing Then Name_Renamed = Name_Renamed & moDP.Symbol

                Name = Name_Renamed

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
                'Write the Native CallStack to the OTError.Exceptions log stream
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Maps numeric property IDs to values: 100 to 102 give style, width and colour; 103 and 104
    ''' give the endpoint dates; 105 and 106 give the prices; 107 gives the tag; 109 gives the
    ''' enabled flag; 108 always gives True. The negative IDs give chart zone, period, compression,
    ''' exchange and the across-timeframes flag, and any other ID gives 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sNative As String = String.Empty

        Try
            Select Case nPropId
                Case 100
                    GetProperties = moSettings.lLineStyle
                Case 101
                    GetProperties = moSettings.lLineWidth
                Case 102
                    GetProperties = moSettings.lColor

                Case 103
                    If Not moDP Is Nothing Then
                        ' Converts with the saved period, compression and across-timeframes flag,
                        ' the same arguments SetProperties uses, so a date read here and written
                        ' back maps to the same offset. Without a data provider the current time
                        ' is returned.
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case 104
                    If Not moDP Is Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case 105
                    GetProperties = mfY1
                Case 106
                    GetProperties = mfY2

                Case 107
                    GetProperties = moSettings.lTag
                Case 109
                    GetProperties = moSettings.bEnabled
                Case 108
                    GetProperties = True

                Case -9999
                    GetProperties = moSettings.nChartZone
                Case -9998
                    GetProperties = moSettings.nPeriod
                Case -9997
                    GetProperties = moSettings.nCompression
                Case -9993
                    GetProperties = moSettings.sTPExchange
                Case -9992
                    GetProperties = moSettings.bShowAcrossTimeframes

                Case Else
                    GetProperties = 0
            End Select

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of GetProperties for the same IDs. Value is an Object coerced into each field's type.
    ''' ID 108 and IDs -9996 to -9994 are accepted with no effect, and unknown IDs are ignored.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropID As Short, ByVal Value As Object)
        Dim sNative As String = String.Empty

        Try
            Select Case nPropID
                Case 100
                    moSettings.lLineStyle = Value
                Case 101
                    moSettings.lLineWidth = Value
                Case 102
                    moSettings.lColor = Value

                Case 103
                    ' Turns the date into an X offset; without a data provider the assignment is
                    ' skipped and the old offset stays.
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                Case 104
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(Value, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                Case 105
                    mfY1 = CSng(Value)
                Case 106
                    mfY2 = CSng(Value)

                Case 107
                    moSettings.lTag = Value
                Case 109
                    moSettings.bEnabled = Value
                Case 108

                Case -9999
                    moSettings.nChartZone = Value
                Case -9998
                    moSettings.nPeriod = Value
                Case -9997
                    moSettings.nCompression = Value
                Case -9993
                    moSettings.sTPExchange = Value
                Case -9992
                    moSettings.bShowAcrossTimeframes = Value

                Case -9996
                Case -9995
                Case -9994
            End Select

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same field as property 107.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sNative As String = String.Empty

        Try
            GetTag = moSettings.lTag

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same field as property 107.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal Value As Object)
        Dim sNative As String = String.Empty

        Try
            moSettings.lTag = Value

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sNative As String = String.Empty

            Try
                Type = moSettings.GraphType

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
                'Write the Native CallStack to the OTError.Exceptions log stream
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            End Try
        End Get
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Dim sNative As String = String.Empty

            Try
                ' The getter reads mbSelected, so it reports the value last set, including after a
                ' drag ends.
                Selected = mbSelected

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
                'Write the Native CallStack to the OTError.Exceptions log stream
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'Custom graphic select caching code....
            Dim bPreviousState As Boolean
            ' Despite its name, bPreviousState holds whether the value changes. DrawSelection
            ' therefore runs only on a real change, and setting the same value twice draws nothing
            ' extra.
            bPreviousState = Not (mbSelected = Value)

            mbSelected = Value
            If bPreviousState Then DrawSelection()
        End Set
    End Property

    ''' <summary>
    ''' Serializes the settings after copying the live points into them, or returns Nothing when
    ''' IsEmpty holds so that an empty tool is not saved.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Dim sNative As String = String.Empty

        Try
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If Not moDP Is Nothing Then
                ' Dates are refreshed only when the data provider's current periodicity and
                ' compression equal the saved ones; otherwise the dates already in moSettings are
                ' written unchanged, while the prices are still copied.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' Stored as a byte; SetSettings reads it back with CBool, so any nonzero value counts
            ' as a placed line.
            moSettings.nRealLine = CByte(mbRealLine)

            GetSettings = Me.moSettings.WriteToBinary()

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads the serialized settings. The live points are rebuilt only when the line flag is set, a
    ''' data provider exists and both dates differ from Date.FromOADate(0); otherwise mfX1 to mfY2
    ''' keep their current values.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal Value() As Byte)
        Dim sNative As String = String.Empty

        Try
            moSettings.LoadFromBinary(Value)

            mbRealLine = CBool(moSettings.nRealLine)
            If mbRealLine And Not moDP Is Nothing And _
                moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub
    ''' <summary>
    ''' True only when a data provider is set, the tool is not selected, and either X offset is zero
    ''' or less, or both points coincide. For example, mfX1 = 0 makes it empty and GetSettings
    ''' returns Nothing. With no data provider it is never empty.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sNative As String = String.Empty

            Try
                IsEmpty = (Not moDP Is Nothing) And (Not mbSelected) And _
                    (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
                'Write the Native CallStack to the OTError.Exceptions log stream
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Initialize reads mbRealLine, which only SetSettings or a MouseDown sets, so the branch taken
    ''' depends on whether settings were loaded before this call. With no data provider it stores
    ''' the references and leaves everything else as it was.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Dim sNative As String = String.Empty

        Dim abySettings As Object

        Try
            moDP = oDP
            moPCD = oPicture
            If moDP Is Nothing Then
                Exit Sub
            End If

            ' New tool: style comes from the picture's segment defaults, or, failing that, only
            ' the colour comes from the alert palette entry. The timeframe and exchange are then
            ' stamped from moDP, and the alert starts enabled and shown across timeframes.
            If Not mbRealLine Then
                If moPCD.GetDefaultSettings(enuGraphType.enuGraphTypeSegment, abySettings) Then
                    SetDefaultSettings(CType(abySettings, Byte()))
                    abySettings = CType(abySettings, Byte())
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphAlert)
                End If

                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
                moSettings.bEnabled = True
                moSettings.bShowAcrossTimeframes = True

            Else
                ' Loaded tool: saved dates become offsets for this data provider. If either date
                ' is unset, the tool reverts to unplaced so the next click places it afresh.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hit-tests without the end boxes and reports whether the point is on the tool. An unplaced
    ''' tool always reports a hit, because DoSelection returns point 2 for it. The result is False
    ''' when the picture or data provider is missing.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNative As String = String.Empty

        Dim nSelect As enuSelect

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (nSelect <> enuSelect.enuSelectNone)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' The viewport is cached first so that the mouse handlers can redraw later with the same
    ''' geometry.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNative As String = String.Empty

        Dim nScale As Integer
        Dim nDrawMode As enuPCDDrawMode
        Dim fX, fY As Single

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Selection boxes are drawn before the coincident-point exit, so a selected
            ' zero-length line still shows its boxes.
            If mbSelected Then DrawSelection()
            If mfX1 = mfX2 And mfY1 = mfY2 Then Exit Sub

            'Save the default draw mode in a local variable
            nDrawMode = moPCD.DrawMode
            nScale = moPCD.DrawScale
            moPCD.DrawScale = mlScale

            'Set the draw mode to XOR for selection and default for everything else.
            moPCD.DrawMode = CInt(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen))
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = moSettings.lLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)

            DrawTrendLine(enuGraphType.enuGraphTypeSegment, moPCD, fOri_X, fOri_Y, fWidth, fHeight, _
                mfX1, mfY1, mfX2, mfY2, enuLineStyle.enuLineStyleSolid, moSettings.lColor)

            ' The icon is skipped while dragging, because it is drawn in the current mode and
            ' would not be erased cleanly by the repeated draws.
            If Not mbMouseIn Then
                ' The icon sits 3 device pixels right of point 1 and Fix truncates toward zero;
                ' for example, a device x of 120.7 plus 3 gives 123.
                fX = Fix(moPCD.XUserToDev(mfX1, mlScale) + 3)
                fY = Fix(moPCD.YUserToDev(mfY1, mlScale))

                ' fX and fY are already device coordinates computed with mlScale, and the scale is
                ' reset to 0 for the texture call.
                moPCD.DrawScale = 0
                InitTexture(moPCD, mlAlertTexture)

                ' The enabled and disabled states draw different source regions of the same
                ' texture into the same 16 by 16 target.
                If moSettings.bEnabled Then
                    moPCD.Texture(mlAlertTexture, -1, 0.015625, 0.015625, 0.515625, 0.515625, 0, 0, fX, fY, 16, 16)
                Else
                    moPCD.Texture(mlAlertTexture, -1, 0.515625, 0.015625, 1, 0.515625, 0, 0, fX, fY, 16, 16)
                End If
            End If

            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the viewport before the early exits, and returns and sets Selected according to
    ''' whether the click hit the tool with any button.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNative As String = String.Empty

        Dim nSelect As enuSelect

        Try
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' A drag still open from an earlier press is finished through MouseUp first, so its
            ' change notification is not lost.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            ' The button argument is a bit mask; a nonzero And result means the left button is
            ' down, which is the only case that starts a drag.
            If (nButton And enuMouseButtons.enuLeftButton) Then
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2

                mnSelect = nSelect
                mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)

                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                ' First click on an unplaced tool: both points go to the click, and because
                ' DoSelection returned point 2, the following drag pulls point 2 out from point 1.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            MouseDown = (nSelect <> enuSelect.enuSelectNone)
            ' The Selected setter draws the end boxes only when the selection state actually
            ' changes.
            Selected = (nSelect <> enuSelect.enuSelectNone)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs only during a drag. It erases the XOR image at the old position, moves the selected
    ''' part, and draws it again, then returns True to report that it handled the move.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNative As String = String.Empty

        Dim fSX, fSY As Single
        Dim bSnap As Boolean

        Try
            If Not mbMouseIn Then Exit Function
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            MouseMove = True

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' The price magnet snaps only when a single endpoint is dragged, never when the whole
            ' line moves.
            bSnap = moPCD.PriceMagnet And _
                (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)

            moPCD.PointDevToUser(fX, fY, fSX, fSY, bSnap, mlScale)

            moPCD.DrawScale = 0
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fSX
                    mfY1 = fSY
                Case enuSelect.enuSelectPoint2
                    mfX2 = fSX
                    mfY2 = fSY
                ' Whole-line move: both points shift by the mouse change. For example, mfX = 10
                ' and fSX = 12 move both X values right by 2.
                Case enuSelect.enuSelectAll
                    mfX1 = mfX1 + (fSX - mfX)
                    mfY1 = mfY1 + (fSY - mfY)
                    mfX2 = mfX2 + (fSX - mfX)
                    mfY2 = mfY2 + (fSY - mfY)

            End Select
            ' Keeps point 2 at or right of point 1. For example, dragging point 2 to X = 5 while
            ' X1 = 8 leaves X2 at 8, and dragging point 1 past point 2 pulls point 2 along with
            ' it.
            If mfX2 < mfX1 Then mfX2 = mfX1

            mfX = fSX
            mfY = fSY

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Ends a drag: it erases the XOR image, clears mbMouseIn, and redraws with the copy pen so the
    ''' icon reappears.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNative As String = String.Empty

        Try
            If Not mbMouseIn Then Exit Function
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            ' Snaps X to whole offsets. Math.Round rounds halves to even, so 12.4 and 12.5 give 12
            ' while 13.5 gives 14.
            mfX1 = Math.Round(mfX1)
            mfX2 = Math.Round(mfX2)

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' The host is told of a change only when some coordinate differs from the snapshot
            ' taken at MouseDown, so a click with no movement does not count as an edit.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If

            'Enable Settings...
            MouseUp = True

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Shows the trend-line settings form modally, titled for alerts, and returns whether the form
    ''' reports that settings changed.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim sNative As String = String.Empty

        Try
            Dim frmTrendLineSet As New frmTrendLineSet
            frmTrendLineSet.Initialize(Me, moPCD)

            frmTrendLineSet.Text = TL("Alert Settings")
            frmTrendLineSet.ShowDialog()
            DoSettings = frmTrendLineSet.SettingsChanged
            frmTrendLineSet.Dispose()

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Decides from the saved dates and prices whether the alert still belongs in the range given
    ''' by dMinX to dMaxX and the value box spanned by fX1, fY1 to fX2, fY2. When the line only
    ''' crosses that box, its saved endpoints are clipped to the box.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim sNative As String = String.Empty

        Dim bPoint1Inside, bPoint2Inside As Boolean
        Dim tPoint1, tPoint2, tMinXY, tMaxXY, tI1, tI2 As TypePoint
        Dim dTemp As Date

        Try
            ' A reversed date range is swapped, so callers may pass the limits in either order.
            If dMinX > dMaxX Then
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If

            tMinXY.dX = Math.Min(fX1, fX2)
            tMinXY.dY = Math.Min(fY1, fY2)
            tMaxXY.dX = Math.Max(fX1, fX2)
            tMaxXY.dY = Math.Max(fY1, fY2)

            'Dates are OUT the Timeframe so the Tool is no longer available
            With Me.moSettings
                ' Either saved date falling outside the range, or a compression of zero or less,
                ' marks the tool outdated at once.
                If .dX1 < dMinX Or .dX1 > dMaxX Or .dX2 < dMinX Or .dX2 > dMaxX Then
                    IsOutdated = True
                    Exit Function
                End If

                If Not (.nCompression > 0) Then
                    IsOutdated = True
                    Exit Function
                End If

                ' Across timeframes, the saved dates are mapped with the data provider's own
                ' timeframe; otherwise they use the timeframe saved with the tool.
                If .bShowAcrossTimeframes Then
                    tPoint1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    tPoint1.dY = .fY1
                    tPoint2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    tPoint2.dY = .fY2
                Else
                    tPoint1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    tPoint1.dY = .fY1
                    tPoint2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    tPoint2.dY = .fY2
                End If

                bPoint1Inside = PointInRect(tPoint1, tMinXY, tMaxXY, True)
                bPoint2Inside = PointInRect(tPoint2, tMinXY, tMaxXY, True)
                ' One endpoint inside the box is enough to keep the tool, and the saved points are
                ' left unchanged.
                If bPoint1Inside Or bPoint2Inside Then
                    'Dates are IN the Timeframe for sure.  Now we check the Values...
                    IsOutdated = False
                    Exit Function
                End If

            End With

            ' With both ends outside and no crossing, the tool is kept only when it was saved on a
            ' different timeframe from the data provider's.
            If Not IntersectLineRect(tPoint1, tPoint2, tMinXY, tMaxXY, tI1, tI2) Then
                If moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression Then
                    IsOutdated = False
                Else
                    IsOutdated = True
                End If
                Exit Function
            End If

            ' The crossing points replace the saved dates and prices, so this check changes
            ' moSettings. CInt rounds the intersection X to a whole offset before it becomes a
            ' date.
            With Me.moSettings
                If .bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(tI1.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(tI2.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(tI1.dX), .nPeriod, .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(tI2.dX), .nPeriod, .nCompression)
                End If
                .fY1 = CSng(tI1.dY)
                .fY2 = CSng(tI2.dY)
            End With

            'Dates are in the time frame.
            IsOutdated = False

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
            'Write the Native CallStack to the OTError.Exceptions log stream
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies only colour, line style and line width from the default blob; the dates, timeframe,
    ''' tag and flags in moSettings stay as they are.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oSettings As New CDrawSettingsAlert
        'Sets default settings
        oSettings.LoadFromBinary(abySettings)
        With Me.moSettings
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
        End With
    End Sub

    ''' <summary>
    ''' Draws a 6 by 6 device-pixel box centred on each endpoint in a highlight colour derived from
    ''' the background. While dragging it uses the XOR pen, so a second call removes the boxes.
    ''' </summary>
    Private Sub DrawSelection()
        Dim fX1, fY1, fX2, fY2 As Single
        Dim nOldDrawMode As enuPCDDrawMode
        Dim nLineStyle As enuLineStyle
        Dim nLineWidth As Short
        Dim nDrawScale As Object

        'This is an example of custom graphic select caching to reduce flicker....
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        'Save the CurrentSettings
        nOldDrawMode = moPCD.DrawMode
        nLineStyle = moPCD.LineStyle
        nLineWidth = moPCD.LineWidth
        nDrawScale = moPCD.DrawScale

        'Set the Selection Drawing Style
        moPCD.DrawMode = CInt(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen))
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1S
        moPCD.ForeColor = moSettings.lColor

        moPCD.DrawScale = 0
        moPCD.Line(22, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.Line(22, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))

        'Restore the Original Settings
        moPCD.LineStyle = nLineStyle
        moPCD.LineWidth = nLineWidth
        moPCD.DrawMode = nOldDrawMode
        moPCD.DrawScale = 0
    End Sub

    ''' <summary>
    ''' Returns which part of the tool lies at device point x, y. Point 1's box is tested before
    ''' point 2's, so point 1 wins where the two boxes overlap.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        'Get Mouse Down Coordinates
        Dim xPoint1 As Single
        Dim yPoint1 As Single
        Dim xPoint2 As Single
        Dim yPoint2 As Single
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single

        DoSelection = enuSelect.enuSelectNone

        ' An unplaced tool answers point 2 for any position; MouseDown and Delete rely on this to
        ' place the first line.
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPoint2
            Exit Function
        End If

        'Get the line coordinates
        xPoint1 = moPCD.XUserToDev(mfX1, mlScale)
        yPoint1 = moPCD.YUserToDev(mfY1, mlScale)
        xPoint2 = moPCD.XUserToDev(mfX2, mlScale)
        yPoint2 = moPCD.YUserToDev(mfY2, mlScale)

        'Get area around the line
        xMin = CSng(IIf(xPoint2 > xPoint1, xPoint1 - 3, fOri_X))
        xMax = CSng(IIf(xPoint2 > xPoint1, fOri_X + fWidth, xPoint1 + 3))
        yMin = CSng(IIf(yPoint2 > yPoint1, yPoint1 - 3, fOri_Y))
        yMax = CSng(IIf(yPoint2 > yPoint1, fOri_Y + fHeight, yPoint1 + 3))

        'If its within the area, look for box if on then look for line
        If x >= xMin And x <= xMax And (y >= yMin And y <= yMax) Then
            ' Box hits need both axes within 3 pixels of an endpoint, and the line itself is
            ' accepted within a tolerance of 4.
            If bBoxes And Math.Abs(x - xPoint1) <= 3 And Math.Abs(y - yPoint1) <= 3 Then
                'Its a Box
                DoSelection = enuSelect.enuSelectPoint1

            ElseIf bBoxes And Math.Abs(x - xPoint2) <= 3 And Math.Abs(y - yPoint2) <= 3 Then
                'Its a Box
                DoSelection = enuSelect.enuSelectPoint2

            ElseIf PointOnLine(x, y, xPoint1, yPoint1, xPoint2, yPoint2, 4) Then
                'Its On The Line
                DoSelection = enuSelect.enuSelectAll
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates the settings object here so that the property and settings members can use it before
    ''' Initialize.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsAlert
        ' -1: the alert texture is not loaded yet (InitTexture).
        mlAlertTexture = -1
    End Sub

End Class
