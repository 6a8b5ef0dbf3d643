' Draws a cycle-lines study, which is a set of vertical lines spaced a fixed number of records
' apart, starting from two anchor points the user places. Lines are drawn forward from the second
' anchor and backward from the first. Initialize and SetSettings turn stored dates into x
' positions, and GetSettings and GetProperties turn them back into dates, so the anchors follow
' the data provider's timeframe. Mouse input runs as MouseDown, MouseMove and MouseUp: MouseDown
' hit-tests and snapshots the anchors, MouseMove erases and redraws in XOR mode, and MouseUp
' rounds the x values and reports any change. Draw computes the record indices and spacing that
' DoSelection later reuses, so hit testing reflects the last paint.
Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility.modGraphUtils
Imports OSGraphs.modGraphMain

''' <summary>
''' ComClass exposes the class to COM clients under fixed class and interface identifiers, so
''' existing clients depend on these values staying unchanged.
''' </summary>
<ComClass("9261AB56-5278-452A-8661-3A9F57FE87B3", "64636659-5E08-4682-AC93-CFB4FA898759")> _
Public Class CDrawCycleLines : Inherits CGraphBase

  ''' <summary>
  ''' Drawing surface that supplies coordinate conversion, draw state, defaults and change
  ''' notification. Every drawing path checks it for Nothing before use.
  ''' </summary>
  Private moPCD As IOTPicture
  ''' <summary>
  ''' Part being dragged, set on a left-button MouseDown and cleared to enuSelectNone in MouseUp.
  ''' MouseMove uses it to decide which coordinates move.
  ''' </summary>
  Private mnSelect As enuSelect
  Private mbSelected As Boolean
  ''' <summary>
  ''' False until the user has placed the anchors. While it is False, DoSelection reports point 2
  ''' for any click, and MouseDown collapses both anchors onto the click.
  ''' </summary>
  Private mbRealLine As Boolean
  ''' <summary>
  ''' True only during a drag. Draw and DrawSelection then use the XOR pen, so drawing the same
  ''' image twice removes it.
  ''' </summary>
  Private mbMouseIn As Boolean
  Private moSettings As CDrawSettingsCycleLines
  ''' <summary>
  ''' Anchor points: x values are in the units returned by ConvertDateToTBO, and y values are in
  ''' user units.
  ''' </summary>
  Private mfX1 As Single
  Private mfX2 As Single
  Private mfY1 As Single
  Private mfY2 As Single

  ''' <summary>
  ''' Anchors as they were at the left-button MouseDown. MouseUp compares against them to decide
  ''' whether to call GraphChange.
  ''' </summary>
  Private mfX1Orig As Single
  Private mfX2Orig As Single
  Private mfY1Orig As Single
  Private mfY2Orig As Single

  ''' <summary>
  ''' Last cursor position in user units. MouseMove uses it as the base for move-all deltas.
  ''' </summary>
  Private mfX As Single
  Private mfY As Single
  ''' <summary>
  ''' Frame geometry recorded by Draw and MouseDown. MouseMove and MouseUp reuse it to redraw.
  ''' </summary>
  Private mfOri_X As Single
  Private mfOri_Y As Single
  Private mfWidth As Single
  Private mfHeight As Single
  ''' <summary>
  ''' Record spacing between the anchors, and the record index of each anchor, all written only by
  ''' CalculateCycleLines.
  ''' </summary>
  Private mfDistance As Single
  Private mfRec1 As Single
  Private mfRec2 As Single

  ''' <summary>
  ''' Paints the cycle lines in user coordinates at mlScale. The nStartRec and nEndRec parameters
  ''' are not used.
  ''' </summary>
  Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
    Dim sSource As String = String.Empty

    Try
      If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
      If moDP.NumRec = 0 Then Exit Sub

      mfOri_X = fOri_X
      mfOri_Y = fOri_Y
      mfWidth = fWidth
      mfHeight = fHeight

      ' Handles are drawn before the coincident-point exit, so a line that has just been created
      ' still shows its handles.
      If mbSelected Then DrawSelection()

      If (mfX1 = mfX2 And mfY1 = mfY2) Then Exit Sub

      Dim nDrawMode As enuPCDDrawMode = moPCD.DrawMode
      Dim TheStyle As enuLineStyle = moSettings.lLineStyle

      ' XOR while dragging lets MouseMove erase the previous image by drawing it a second time.
      moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
      moPCD.DrawScale = mlScale
      moPCD.ForeColor = moSettings.lColor
      moPCD.LineStyle = TheStyle
      moPCD.LineWidth = moSettings.lLineWidth

      ' Refreshes mfRec1, mfRec2 and mfDistance. A zero spacing would make the record loops below
      ' step by zero.
      CalculateCycleLines()

      If mfDistance = 0 Then
        moPCD.DrawScale = 0
        moPCD.DrawMode = nDrawMode
        Exit Sub
      End If

      Dim xPosition As Single
      Dim lCalculatedStartRec As Single

      ' Each line runs from user y 0 up to the user y of device pixel 10.
      Dim yTop As Single = moPCD.YDevToUser(10, mlScale)
      Dim yBottom As Single
      Dim lRec As Integer
      ' Example: rec1 = 10, rec2 = 15, NumRec = 32. The spacing is 5, so lines are drawn at
      ' records 15, 20, 25 and 30.
      For lRec = mfRec2 To moDP.NumRec - 1 Step mfDistance
        xPosition = ConvertDateToTBO(moDP.Date(lRec), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
        moPCD.Line(0, xPosition, 0, xPosition, yTop, 0, moSettings.lColor)
      Next

      ' After a completed forward loop, lRec is past the last record, so no bar exists to date the
      ' next line. Its x is projected one spacing beyond the last drawn record: that record's
      ' device x plus the device width of mfDistance user units, converted back to user x. In the
      ' example, the extra line falls one spacing right of record 30.
      If lRec > moDP.NumRec - 1 Then
        lCalculatedStartRec = moPCD.XUserToDev(ConvertDateToTBO(moDP.Date(lRec - (mfDistance * 1)), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression), mlScale)
        ' yBottom holds a device-space width, not a y value.
        yBottom = moPCD.XUserToDev(mfDistance, mlScale) - moPCD.XUserToDev(0, mlScale)
        xPosition = moPCD.XDevToUser(lCalculatedStartRec + yBottom, mlScale)
        moPCD.Line(0, xPosition, 0, xPosition, yTop, 0, moSettings.lColor)
      End If

      xPosition = mfX1
      ' Continues the example: lines at records 10, 5 and 0.
      For lRec = mfRec1 To 0 Step -mfDistance
        xPosition = ConvertDateToTBO(moDP.Date(lRec), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
        moPCD.Line(0, xPosition, 0, xPosition, yTop, 0, moSettings.lColor)
      Next

      ' Only the draw scale and draw mode are put back; the colour, style and width set above stay
      ' on the surface.
      moPCD.DrawScale = 0
      moPCD.DrawMode = nDrawMode
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try
  End Sub

  ''' <summary>
  ''' Maps a property id to the value it stands for. Ids that are not listed return 0.
  ''' </summary>
  Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
    Dim sSource As String = String.Empty

    Try
      Select Case nPropId
        Case enuPropertyValue.pvLineStyle : Return moSettings.lLineStyle
        Case enuPropertyValue.pvLineWidth : Return moSettings.lLineWidth
        Case enuPropertyValue.pvForeColor : Return moSettings.lColor
        ' Anchor x values are turned back into dates using the stored period, compression and
        ' across-timeframes flag. Without a provider, the current time is returned instead.
        Case enuPropertyValue.pvX1
          If Not (moDP Is Nothing) Then
            Return ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          Else
            Return Now()
          End If
        Case enuPropertyValue.pvX2
          If Not (moDP Is Nothing) Then
            Return ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          Else
            Return Now()
          End If
        Case enuPropertyValue.pvY1 : Return mfY1
        Case enuPropertyValue.pvY2 : Return mfY2
        Case enuPropertyValue.pvTag : Return moSettings.lTag

        Case enuPropertyValue.pvGraphType : Return moSettings.GraphType
        Case enuPropertyValue.pvChartZone : Return moSettings.nChartZone
        Case enuPropertyValue.pvPeriod : Return moSettings.nPeriod
        Case enuPropertyValue.pvCompression : Return moSettings.nCompression
        Case enuPropertyValue.pvExchange : Return moSettings.sTPExchange
        Case enuPropertyValue.pvShowAcrossTimeFrames : Return moSettings.bShowAcrossTimeframes
        Case enuPropertyValue.pvAutoSettings : Return False
        Case Else : Return 0
      End Select

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

  ''' <summary>
  ''' Serializes the settings. It returns Nothing when IsEmpty reports that no usable line exists.
  ''' </summary>
  Public Overrides Function GetSettings() As Byte()
    Dim sSource As String = String.Empty

    Try
      If IsEmpty Then Return Nothing

      If Not (moDP Is Nothing) Then

        ' Dates are written only when the provider's periodicity and compression match the stored
        ' ones. This way, x positions measured on another timeframe do not overwrite the saved
        ' dates.
        If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
          moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
        End If

        moSettings.fY1 = mfY1
        moSettings.fY2 = mfY2
      End If

      ' Saving the placed flag lets SetSettings and Initialize tell a restored line apart from one
      ' that has not been drawn yet.
      moSettings.nRealLine = mbRealLine

      Return moSettings.WriteToBinary
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

  Public Overrides Function GetTag() As Object
    Dim sSource As String = String.Empty

    Try
      Return moSettings.lTag
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

  ''' <summary>
  ''' Binds the surface and the provider. The provider is required for everything after the
  ''' assignments.
  ''' </summary>
  Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
    Dim sSource As String = String.Empty
    Dim vVbl As Object

    Try
      moDP = oDP
      moPCD = oPicture
      If moDP Is Nothing Then Exit Sub

      ' For a new line, appearance comes from the surface's stored defaults for this graph type,
      ' or else from the palette line colour. The timeframe and exchange come from the provider.
      If Not mbRealLine Then
        If (moPCD.GetDefaultSettings(moSettings.GraphType, vVbl)) Then
          SetDefaultSettings(vVbl)
        Else
          moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
        End If
        moSettings.nPeriod = moDP.Periodicity
        moSettings.nCompression = moDP.Compression
        moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
      Else
        ' SetSettings skips date conversion while no provider is attached, so this branch converts
        ' dates loaded before Initialize. If either date equals OLE date 0, the line is treated as
        ' not placed, and the next click starts a new one.
        If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
          mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          mfY1 = moSettings.fY1
          mfY2 = moSettings.fY2
        Else
          mbRealLine = False
        End If

      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Sub

  Public Overrides ReadOnly Property IsEmpty() As Boolean
    Get
      Dim sSource As String = String.Empty

      Try
        ' True only when a provider exists, the line is not selected, and either anchor x is 0 or
        ' less or both anchors coincide. Example: mfX1 = mfX2 = 5 with equal y values counts as
        ' empty. Without a provider the result is False.
        Return Not moDP Is Nothing And (Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2)))
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Ignores all its inputs, so this study is never reported as outdated.
  ''' </summary>
  Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
    Dim sSource As String = String.Empty

    Try
      Return False
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

  ''' <summary>
  ''' Hit-tests the click and, for a left button, starts a drag on the part that was hit. It returns
  ''' whether anything was hit.
  ''' </summary>
  Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Dim nSelect As enuSelect
    Dim sSource As String = String.Empty

    Try
      mfOri_X = fOri_X
      mfOri_Y = fOri_Y
      mfWidth = fWidth
      mfHeight = fHeight

      If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
      ' A drag still open from an earlier press is finished through MouseUp first, so its XOR
      ' image is erased and its change is reported.
      If mbMouseIn Then
        MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
        mbMouseIn = False
      End If

      nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
      ' Other buttons still select or deselect the study but never start a drag or touch the
      ' anchors.
      If CBool(nButton And enuMouseButtons.enuLeftButton) Then
        mfX1Orig = mfX1
        mfX2Orig = mfX2
        mfY1Orig = mfY1
        mfY2Orig = mfY2

        mnSelect = nSelect
        ' Because enuSelectNone is 0, any hit starts a drag.
        mbMouseIn = mnSelect <> 0

        ' Stores the press position in user units as the base for MouseMove's move-all deltas.
        mfX = moPCD.XDevToUser(fX, mlScale)
        mfY = moPCD.YDevToUser(fY, mlScale)

        ' First click on a new line: DoSelection has returned point 2, so both anchors start here
        ' and the drag extends point 2.
        If Not mbRealLine Then
          mbRealLine = True

          mfX1 = mfX
          mfX2 = mfX
          mfY1 = mfY
          mfY2 = mfY
        End If
      End If

      MouseDown = (nSelect <> 0)
      ' Assigning Selected redraws the handles only when the value changes.
      Selected = (nSelect <> 0)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try
  End Function

  ''' <summary>
  ''' Handles only drags started by MouseDown. It returns True when it has acted.
  ''' </summary>
  Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Dim sSource As String = String.Empty
    Dim bSnap As Boolean
    Dim fDX As Single
    Dim fDY As Single

    Try
      If Not mbMouseIn Then Exit Function
      If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

      MouseMove = True
      ' Drawing the XOR image a second time removes the previous frame before the anchors move.
      Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
      ' Price snapping applies only when an endpoint is dragged, never when the whole study moves.
      bSnap = (moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2))
      moPCD.PointDevToUser(fX, fY, fDX, fDY, bSnap, mlScale)

      Select Case mnSelect
        Case enuSelect.enuSelectPoint1
          mfX1 = fDX
          mfY1 = fDY
        Case enuSelect.enuSelectPoint2
          mfX2 = fDX
          mfY2 = fDY
        ' Both anchors shift by the cursor's change since the last event. Example: mfX = 100 and
        ' fDX = 103 move both x values by +3.
        Case enuSelect.enuSelectAll
          mfX1 += (fDX - mfX)
          mfY1 += (fDY - mfY)
          mfX2 += (fDX - mfX)
          mfY2 += (fDY - mfY)
      End Select

      mfX = fDX
      mfY = fDY
      Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try
  End Function

  ''' <summary>
  ''' Ends a drag. It returns True only when a drag was in progress.
  ''' </summary>
  Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Dim sSource As String = String.Empty

    Try
      If Not mbMouseIn Then Exit Function
      If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

      ' This first Draw erases the XOR image. Clearing mbMouseIn makes the next Draw use the copy
      ' pen, so the final image stays on screen.
      Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
      mbMouseIn = False

      ' x values are snapped to whole numbers. System.Math.Round rounds halves to even: 12.6 gives
      ' 13, but 12.5 gives 12.
      mfX1 = Round(mfX1)
      mfX2 = Round(mfX2)

      Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

      mnSelect = enuSelect.enuSelectNone
      ' The change is reported only if an anchor differs from the MouseDown snapshot, so a click
      ' without movement is not reported.
      If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then moPCD.GraphChange(Me)
      MouseUp = True

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try
  End Function

  Public Overrides ReadOnly Property Name() As String
    Get
      Dim sSource As String = String.Empty
      Dim sName As String

      Try
        sName = "CDrawCycleLines: "
        If Not moDP Is Nothing Then sName += moDP.Symbol
        Return sName
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try

    End Get
  End Property

  Public Overrides Property Selected() As Boolean
    Get
      Dim sSource As String = String.Empty

      Try
        Return mbSelected
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try

    End Get
    Set(ByVal Value As Boolean)
      ' Handles are redrawn only on a real change. With the XOR pen, drawing them a second time
      ' would erase them.
      Dim bChanged As Boolean = (mbSelected <> Value)
      mbSelected = Value

      If bChanged Then DrawSelection()
    End Set
  End Property

  ''' <summary>
  ''' Stores a property value. Assignments rely on implicit conversion of Value, so a value of the
  ''' wrong type throws.
  ''' </summary>
  Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
    Dim sSource As String = String.Empty
    Dim bUpdate As Boolean

    Try
      Select Case nPropId
        Case enuPropertyValue.pvLineStyle : moSettings.lLineStyle = Value
        Case enuPropertyValue.pvLineWidth : moSettings.lLineWidth = Value
        Case enuPropertyValue.pvForeColor : moSettings.lColor = Value
        ' Dates are converted to x positions only when a provider is attached; otherwise the value
        ' is dropped.
        Case enuPropertyValue.pvX1 : If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
        Case enuPropertyValue.pvX2 : If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
        Case enuPropertyValue.pvY1 : mfY1 = Value
        Case enuPropertyValue.pvY2 : mfY2 = Value
        Case enuPropertyValue.pvTag : moSettings.lTag = Value

        Case enuPropertyValue.pvGraphType : moSettings.GraphType = Value
        Case enuPropertyValue.pvChartZone : moSettings.nChartZone = Value
        Case enuPropertyValue.pvPeriod : moSettings.nPeriod = Value
        Case enuPropertyValue.pvCompression : moSettings.nCompression = Value

        Case enuPropertyValue.pvExchange : moSettings.sTPExchange = Value
        ' Only this property triggers GraphChange, since it changes how dates map to x positions.
        Case enuPropertyValue.pvShowAcrossTimeFrames
          moSettings.bShowAcrossTimeframes = Value
          bUpdate = True
        ' Auto and manual settings are accepted but have no effect.
        Case enuPropertyValue.pvAutoSettings
        Case enuPropertyValue.pvManualSettings
      End Select

      If bUpdate And Not moPCD Is Nothing Then moPCD.GraphChange(Me)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Sub

  ''' <summary>
  ''' Restores the settings from their binary form.
  ''' </summary>
  Public Overrides Sub SetSettings(ByVal oValue As Byte())
    Dim sSource As String = String.Empty

    Try
      moSettings.LoadFromBinary(oValue)

      mbRealLine = moSettings.nRealLine

      ' Anchors are re-derived from the stored dates only when a provider exists and both dates
      ' differ from OLE date 0. Otherwise, Initialize does the conversion later.
      If mbRealLine And Not moDP Is Nothing Then
        If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
          mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
          mfY1 = moSettings.fY1
          mfY2 = moSettings.fY2
        End If
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Sub

  Public Overrides Sub SetTag(ByVal oValue As Object)
    Dim sSource As String = String.Empty

    Try
      moSettings.lTag = oValue
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Sub

  Public Overrides ReadOnly Property Type() As enuGraphType
    Get
      Dim sSource As String = String.Empty

      Try
        Return enuGraphType.enuGraphTypeCycleLines
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Reports whether a delete at this point targets the study. Endpoint boxes are excluded from the
  ''' test, so only a cycle line counts, or any point while the line is not yet placed.
  ''' </summary>
  Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Dim nSelect As enuSelect
    Dim sSource As String = String.Empty

    Try
      If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

      nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
      Delete = (nSelect <> 0)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

  ''' <summary>
  ''' Shows the shared settings form modally and returns whether it changed anything.
  ''' </summary>
  Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
    Dim sSource As String = String.Empty

    Try
      Dim frmSettings As New frmTrendLineSet

      frmSettings.Initialize(Me, moPCD)
      frmSettings.Text = TL("Cycle Lines Study Settings")
      frmSettings.ShowDialog()

      DoSettings = frmSettings.SettingsChanged
      frmSettings.Dispose()

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
    End Try

  End Function

#Region "Private"

  ''' <summary>
  ''' Draws a 7 by 7 pixel box around each anchor, the same ±3 pixel range that DoSelection accepts
  ''' as an endpoint hit. DrawScale 0 is paired with the device coordinates computed here.
  ''' </summary>
  Private Sub DrawSelection()
    Dim fX1 As Single
    Dim fY1 As Single
    Dim fX2 As Single
    Dim fY2 As Single
    Dim nDrawMode As enuPCDDrawMode
    Dim nStyle As enuLineStyle
    Dim nWidth As Short

    fX1 = moPCD.XUserToDev(mfX1, mlScale)
    fY1 = moPCD.YUserToDev(mfY1, mlScale)
    fX2 = moPCD.XUserToDev(mfX2, mlScale)
    fY2 = moPCD.YUserToDev(mfY2, mlScale)

    nDrawMode = moPCD.DrawMode
    nStyle = moPCD.LineStyle
    nWidth = moPCD.LineWidth

    ' Style, width and draw mode are saved and restored around the boxes; the colour and draw
    ' scale are left changed.
    moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
    moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
    moPCD.LineWidth = 1
    moPCD.ForeColor = moSettings.lColor
    moPCD.DrawScale = 0

    moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
    moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))

    moPCD.LineStyle = nStyle
    moPCD.LineWidth = nWidth

    moPCD.DrawMode = nDrawMode
  End Sub

  ''' <summary>
  ''' Copies only appearance and the across-timeframes flag from the stored defaults, leaving
  ''' positions, timeframe and tag as they are.
  ''' </summary>
  Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
    Dim oDefaultSettings As New CDrawSettingsCycleLines

    oDefaultSettings.LoadFromBinary(abySettings)
    With moSettings
      .lColor = oDefaultSettings.lColor
      .lLineStyle = oDefaultSettings.lLineStyle
      .lLineWidth = oDefaultSettings.lLineWidth
      .bShowAcrossTimeframes = oDefaultSettings.bShowAcrossTimeframes
    End With

  End Sub

  ''' <summary>
  ''' Classifies a device-space point as endpoint 1, endpoint 2, a cycle line (move all) or nothing.
  ''' bBoxes = False skips the endpoint tests.
  ''' </summary>
  Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
    Dim fX1 As Single
    Dim fX2 As Single
    Dim fY1 As Single
    Dim fY2 As Single


    DoSelection = enuSelect.enuSelectNone
    ' Until the line is placed, any point counts as point 2, which starts creation in MouseDown.
    If Not mbRealLine Then
      DoSelection = enuSelect.enuSelectPoint2
    Else
      fX1 = moPCD.XUserToDev(mfX1, mlScale)
      fY1 = moPCD.YUserToDev(mfY1, mlScale)
      fX2 = moPCD.XUserToDev(mfX2, mlScale)
      fY2 = moPCD.YUserToDev(mfY2, mlScale)

      Dim dMinX As Single
      Dim dMaxX As Single
      Dim dMinY As Single
      Dim dMaxY As Single
      Dim yTop As Single
      Dim lRec As Integer

      ' Min and Max make the frame test work whatever the sign of the width or height.
      dMinX = fOri_X
      dMinY = fOri_Y
      dMaxX = fOri_X + fWidth
      dMaxY = fOri_Y + fHeight

      ' mfRec1, mfRec2 and mfDistance are only computed by Draw. Hit testing uses the values from
      ' the last paint, and while the distance is zero only the point handles can be hit.

      If x >= Min(dMinX, dMaxX) And x <= Max(dMinX, dMaxX) And y >= Min(dMinY, dMaxY) And y <= Max(dMinY, dMaxY) Then
        ' Endpoint 1 takes priority when both boxes overlap the point.
        If bBoxes And Abs(x - fX1) <= 3 And Abs(y - fY1) <= 3 Then
          DoSelection = enuSelect.enuSelectPoint1
        ElseIf bBoxes And Abs(x - fX2) <= 3 And Abs(y - fY2) <= 3 Then
          DoSelection = enuSelect.enuSelectPoint2
        ElseIf mfDistance <> 0 Then
          ' Lines are tested as vertical segments in device space, from device y 0 to the device y
          ' of user value 0, with a 4-pixel tolerance.
          yTop = moPCD.YUserToDev(0, mlScale)
          ' Lines after point 2 grow in x, so the scan stops at the first line right of the
          ' cursor beyond the hit tolerance. The backward scan below does the same to the left.
          For lRec = mfRec2 To moDP.NumRec - 1 Step mfDistance
            ' fX2 and fY1 are reused here: fX2 holds the line's x position and fY1 holds its
            ' device x.
            fX2 = ConvertDateToTBO(moDP.Date(lRec), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
            fY1 = moPCD.XUserToDev(fX2, mlScale)
            If x < fY1 - 4 Then Exit For
            If PointOnLine(x, y, fY1, 0, fY1, yTop, 4) Then
              DoSelection = enuSelect.enuSelectAll
              Exit For
            End If
          Next
          For lRec = mfRec1 To 0 Step -mfDistance
            fX2 = ConvertDateToTBO(moDP.Date(lRec), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
            fY1 = moPCD.XUserToDev(fX2, mlScale)
            If x > fY1 + 4 Then Exit For
            If PointOnLine(x, y, fY1, 0, fY1, yTop, 4) Then
              DoSelection = enuSelect.enuSelectAll
              Exit For
            End If
          Next
        End If
      End If
    End If
  End Function


  ''' <summary>
  ''' Derives the anchors' record indices and the spacing between them. Draw and DoSelection both
  ''' use the results.
  ''' </summary>
  Private Sub CalculateCycleLines()

    mfRec1 = moDP.FindRecordByTBO(mfX1)
    mfRec2 = moDP.FindRecordByTBO(mfX2)

    ' Negative lookups are clamped to record 0. If both anchors come out as 0, the spacing is 0
    ' and nothing is drawn.
    If mfRec1 < 0 Then
      mfRec1 = 0
    End If
    If mfRec2 < 0 Then
      mfRec2 = 0
    End If

    ' Example: anchors at records 40 and 52 give a spacing of 12, whichever anchor is first.
    mfDistance = Abs(mfRec1 - mfRec2)

  End Sub

#End Region

#Region "Shared"

  ''' <summary>
  ''' enuSelectNone is 0, so callers test for any hit with "&lt;&gt; 0".
  ''' </summary>
  Private Enum enuSelect
    enuSelectNone = 0
    enuSelectPoint1
    enuSelectPoint2
    enuSelectAll
  End Enum

#End Region

    ''' <summary>
    ''' The settings object exists from construction, so members that read moSettings work before
    ''' SetSettings or Initialize runs.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsCycleLines
    End Sub

End Class
