#Region "Imports"

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility.modGraphUtils

#End Region

''' <summary>
''' The graph class that implement a Tirone Levels.
''' </summary>
''' <remarks>
''' </remarks>
<ComClass("5B381E1E-D744-4595-9D15-02F9D573CB43", "5335A02C-DA23-4123-8183-19DC98B1FB91")> _
Public Class CDrawTironeLevels : Inherits CGraphBase

#Region "Local Variables"

    ''' <summary>
    ''' All drawing and every device-to-user conversion go through this picture. It is Nothing until
    ''' Initialize runs, and every entry point checks it first.
    ''' </summary>
    Private moPCD As EldeLin.IOTPicture

    ' Stati della procedura di disegno di una linea
    Private Enum enuSelect
        ''' <summary>
        ''' Selects which part a drag moves: one endpoint, or the whole study.
        ''' </summary>
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectAll = 3
    End Enum
    ' Stati del disegno
    Private mnSelect As enuSelect
    ''' <summary>
    ''' mbSelected controls whether handles are drawn. mbRealLine is False until the study has been
    ''' anchored by a click or loaded with valid dates. mbMouseIn is True for the length of a drag.
    ''' </summary>
    Private mbSelected As Boolean
    Private mbRealLine As Boolean
    Private mbMouseIn As Boolean
    ' Variabili che mantengono le informazioni riguardo i settings della linea
    Private moSettings As CDrawSettingsTironeLevels
    ' Punti di inizio e fine della linea in unita TBO
    Private mfX1 As Single
    ''' <summary>
    ''' mfY1 and mfY2 are overwritten with the middle level on every Draw.
    ''' </summary>
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    ' Punti di inizio e fine della linea in unita TBO
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    'Coordinate del mouse
    Private mfX As Single
    Private mfY As Single
    Private mfOri_X As Single
    Private mfOri_Y As Single
    ''' <summary>
    ''' The frame geometry is cached so the mouse handlers can redraw with the last known area.
    ''' </summary>
    Private mfWidth As Single
    Private mfHeight As Single
    ''' <summary>
    ''' These are the three levels from the last Draw, in user units, used by the hit-test.
    ''' </summary>
    Private mfYTop As Single
    Private mfYCenter As Single
    Private mfYLow As Single

#End Region

    ''' <summary>
    ''' Draws the graphic object.
    ''' </summary>
    ''' <param name="fOri_X"></param>
    ''' <param name="fOri_Y"></param>
    ''' <param name="fWidth"></param>
    ''' <param name="fHeight"></param>
    ''' <param name="nStartRec"></param>
    ''' <param name="nEndRec"></param>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, _
                              ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 1
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            ' Check the picure
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            ' Copy the parameters
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Eventuali aspetti di selezione
            If mbSelected Then DrawSelection()

            ' Se il trendline non è completo non disegna niente
            If mfX1 = mfX2 And mfY1 = mfY2 Then Exit Sub

            Dim nDrawMode As enuPCDDrawMode = moPCD.DrawMode
            Dim lLineStyle As enuLineStyle = moSettings.lLineStyle
            ' While a drag is in progress (mbMouseIn), drawing uses XOR. Drawing the same image
            ' twice erases it, which is how the mouse handlers remove the previous frame before
            ' drawing the new one.
            moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)

            moPCD.DrawScale = CType(mlScale, enuPCDChartZone)
            moPCD.ForeColor = moSettings.lColor

            ' Line atributes
            moPCD.LineStyle = lLineStyle
            moPCD.LineWidth = CShort(moSettings.lLineWidth)

            Dim fY1, fY2, fY3 As Single
            CalculateTironeLines(fY1, fY2, fY3)
            mfYTop = fY1
            mfYCenter = fY2
            mfYLow = fY3
            ' Both stored Y values are forced onto the middle level on every draw. The endpoint
            ' handles, the hit-test and the values saved by GetSettings therefore always follow
            ' the middle line, not the mouse Y.
            mfY2 = mfYCenter
            mfY1 = mfYCenter

            moPCD.Line(0, mfX1, fY1, mfX2, fY1, 0, moSettings.lColor)
            ' The middle level always uses the fixed colour value 255, whatever the configured
            ' colour is.
            moPCD.Line(0, mfX1, fY2, mfX2, fY2, 0, 255)
            moPCD.Line(0, mfX1, fY3, mfX2, fY3, 0, moSettings.lColor)

            ' DrawScale and DrawMode are put back so that later graphs drawn on the same picture
            ' are not affected.
            moPCD.DrawScale = 0
            moPCD.DrawMode = nDrawMode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns one of the settings of the indicator.
    ''' </summary>
    ''' <param name="nPropId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 5
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            Select Case nPropId

                Case 100
                    Return moSettings.lLineStyle

                Case 101
                    Return moSettings.lLineWidth

                Case 102
                    Return moSettings.lColor

                Case 103
                    If Not moDP Is Nothing Then
                        Return ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        ' Without a provider there is no bar to convert, so the current time is
                        ' returned.
                        Return Now
                    End If

                Case 104
                    If Not moDP Is Nothing Then
                        Return ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        Return Now
                    End If

                Case 105
                    Return mfY1

                Case 106
                    Return mfY2

                Case 107
                    Return moSettings.lTag

                Case CInt(enuGraphPropId.nGraphType)
                    Return moSettings.GraphType

                Case CInt(enuGraphPropId.nChartZone)
                    Return moSettings.nChartZone

                Case CInt(enuGraphPropId.nPeriod)
                    Return moSettings.nPeriod

                Case CInt(enuGraphPropId.nCompression)
                    Return moSettings.nCompression

                Case CInt(enuGraphPropId.sExchange)
                    Return moSettings.sTPExchange

                Case CInt(enuGraphPropId.bShowAcrossTimeframes)
                    Return moSettings.bShowAcrossTimeframes

                ' Property 108 is always reported as False.
                Case 108
                    Return False

                ' Unknown ids return 0 rather than raising an error.
                Case Else
                    Return 0

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the settings.
    ''' </summary>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' Useful if the caller want to save the status of the object to use the function SetSettings() lately.
    ''' </remarks>
    Public Overrides Function GetSettings() As Byte()

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 8
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            If IsEmpty Then Return Nothing

            ' Save the settings
            If Not moDP Is Nothing Then
                ' Dates are rewritten only when the provider shows the study's own timeframe.
                ' Under any other periodicity or compression, the dates saved earlier are kept as
                ' they were.
                If moDP.Periodicity = moSettings.nPeriod And moDP.Compression = moSettings.nCompression Then
                    ' A same periodicity
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' The real-line flag is stored as 255 or 0. SetSettings reads any non-zero value back
            ' as True.
            moSettings.nRealLine = CByte(IIf(mbRealLine, 255, 0))

            ' Return Settings buffer
            Return moSettings.WriteToBinary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the associated tag (usually an indicator name) given to the object.
    ''' </summary>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Function GetTag() As Object

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 3
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            Return moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Function

    ''' <summary>
    ''' Initializes the object with references to PCD, GraphManagerand DP.
    ''' </summary>
    ''' <param name="oPicture">
    ''' OTPicture object reference
    ''' </param>
    ''' <param name="oGraphManager">
    ''' GraphManager a object that implements IOTGraphManager
    ''' </param>
    ''' <param name="oDP">
    ''' DP to which the object is bound.
    ''' </param>
    ''' <remarks>
    ''' No data are returned by this procedure.
    ''' Called only by the GraphManager.
    ''' It is not indicated to be called by a single caller.
    ''' </remarks>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, _
                                     ByVal oDP As COTDPBase)

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 3
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs
        Dim oSettings As Object

        Try

            moDP = oDP
            moPCD = oPicture

            ' Check DP's presence
            If moDP Is Nothing Then Exit Sub

            ' Check if the object was created directly by a new instruction
            ' and apply its default settings.
            If Not mbRealLine Then

                If moPCD.GetDefaultSettings(moSettings.GraphType, oSettings) Then
                    SetDefaultSettings(CType(oSettings, Byte()))
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

            Else

                ' Check if we are loading this object from a Connection String
                If moSettings.dX1 <> DateTime.FromOADate(0) And moSettings.dX2 <> DateTime.FromOADate(0) Then

                    ' Take TBO values starting from settings
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2

                Else

                    mbRealLine = False

                End If

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the object is undefined.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks>
    ''' </remarks>
    Public Overrides ReadOnly Property IsEmpty() As Boolean

        Get

            Dim sFileName As String = String.Empty
            Const lCurrFunc As Integer = 11
            Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

            Try

                ' VB binds And before Or here. The study is empty only with a data provider
                ' attached and not selected, when either X is at or before TBO 0 or both endpoints
                ' coincide. Without a data provider it is never empty.
                IsEmpty = Not moDP Is Nothing And Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or mfX1 = mfX2 And mfY1 = mfY2)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
                LogError(ex, _
                           Err.Number, _
                           Err.Description, _
                           ex.StackTrace & vbNewLine & vbNewLine & _
                           "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                           False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Returns whether the graph needs to be recalculated in base of a DP status change or not.
    ''' </summary>
    ''' <param name="oDP">
    ''' Reference of the changed DP.
    ''' </param>
    ''' <param name="dMinX">
    ''' Date of the first visibile record (Left)
    ''' </param>
    ''' <param name="dMaxX">
    ''' Date of the last visibile record (Right)
    ''' </param>
    ''' <param name="fX1">
    ''' Left limit of the zone that has been changed, in TBO.
    ''' </param>
    ''' <param name="fY1">
    ''' Top limit of the zone that has been changed, in value.
    ''' </param>
    ''' <param name="fX2">
    ''' Right limit of the zone that has been changed, in TBO.
    ''' </param>
    ''' <param name="fY2">
    ''' Bottom limits of the zone that has been changed, in value.
    ''' </param>
    ''' <remarks>
    ''' Called only by the GraphManager.
    ''' It is not indicated to be called by a single caller.
    ''' </remarks>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, _
                                         ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 20
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs
        Dim oIP1 As TypePoint
        Dim oIP2 As TypePoint

        Try

            Dim bP1InRect As Boolean
            Dim bP2InRect As Boolean

            ' Check order of parameters and corrects it
            If dMinX > dMaxX Then
                Dim dTemp As Date
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If
            ' Prepare the rect of the selection
            Dim oRect1 As TypePoint
            Dim oRect2 As TypePoint
            oRect1.dX = Math.Min(fX1, fX2) : oRect1.dY = Math.Min(fY1, fY2)
            oRect2.dX = Math.Max(fX1, fX2) : oRect2.dY = Math.Max(fY1, fY2)

            Dim oP1 As TypePoint
            Dim oP2 As TypePoint

            ' Search for intersection
            With moSettings

                If .dX1 < dMinX Or .dX1 > dMaxX Or .dX2 < dMinX Or .dX2 > dMaxX Then
                    ' The settings are outside the left and right visibile limits
                    IsOutdated = True
                    Exit Function
                End If

                ' Verifies if the settings are pending or not
                If .nCompression <= 0 Then
                    IsOutdated = True
                    Exit Function
                End If

                ' Settings are ready - convert the settings to tbo values
                If .bShowAcrossTimeframes Then
                    ' If compaibile timeframes are enabled compares the graph with the given dp (evaluated on its t/b) ...
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    oP2.dY = .fY2
                Else
                    ' ... othewise compares the graph only with the dp that proprietary of that graph, based on its t/b
                    oP1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    oP1.dY = .fY1
                    oP2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    oP2.dY = .fY2
                End If

                bP1InRect = PointInRect(oP1, oRect1, oRect2, True)
                bP2InRect = PointInRect(oP2, oRect1, oRect2, True)
                If Not (bP1InRect Or bP2InRect) Then
                    ' None of the end points is present in the changed rect
                    If moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression Then
                        IsOutdated = False
                        Exit Function
                    End If
                    IsOutdated = True
                    Exit Function
                End If

            End With

            ' Verifies every side of the rect for intersection
            If Not IntersectLineRect(oP1, oP2, oRect1, oRect2, oIP1, oIP2) Then

                ' The line doesn't intersect the rect.
                ' It means that the all graph are outside the rect.
                If moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression Then
                    IsOutdated = False
                    Exit Function
                End If
                IsOutdated = True
                Exit Function

            End If

            ' Recalculate the real line
            With moSettings
                If .bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(oIP1.dX), oDP.Periodicity, oDP.Compression)
                    .fY1 = CSng(oIP1.dY)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oIP2.dX), oDP.Periodicity, oDP.Compression)
                    .fY2 = CSng(oIP2.dY)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(oIP1.dX), .nPeriod, .nCompression)
                    .fY1 = CSng(oIP1.dY)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oIP2.dX), .nPeriod, .nCompression)
                    .fY2 = CSng(oIP2.dY)
                End If
            End With

            ' Graph is unchanged
            IsOutdated = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Function

    ''' <summary>
    ''' Adjust the graph on a mouse down
    ''' </summary>
    ''' <param name="nShift">
    ''' 0 = Normal Select / 1 = Adding to a current selection / -1 = Remove from selection
    ''' </param>
    ''' <returns>
    ''' Boolean
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
                                        ByVal fX As Single, ByVal fY As Single, _
                                        ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                        ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 8
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            ' Copio le coordinate del picture nelle variabili globali
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Check the picure
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' Controlla se si sta iniziando una nuova linea
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' Checks the selected area of the line.
            Dim nSelected As enuSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            ' Only the left button starts a drag. Other buttons still change the selection below.
            If nButton And enuMouseButtons.enuLeftButton Then
                ' Se e' stato premuto il tasto sinistro del mouse allora memorizzo il punto, durante il trascinamento lo posso cambiare
                ' (cio fa si che alla fine con il rilascio del tasto la linea abbia come secondo punto l'ultima posizione del mouse)
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                ' Sono in grado di cominciare il trascinamento della linea
                mnSelect = nSelected
                mbMouseIn = mnSelect <> enuSelect.enuSelectNone
                ' Prendo la posizione iniziale dal mouse
                mfX = moPCD.XDevToUser(fX, CType(mlScale, enuPCDChartZone))
                mfY = moPCD.YDevToUser(fY, CType(mlScale, enuPCDChartZone))
                If Not mbRealLine Then
                    ' E' la linea reale
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            MouseDown = nSelected <> enuSelect.enuSelectNone

            ' Set the selection
            Selected = MouseDown

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                           Err.Number, _
                           Err.Description, _
                           ex.StackTrace & vbNewLine & vbNewLine & _
                           "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                           False)
        End Try

    End Function

    ''' <summary>
    ''' Adjust the graph on a mouse move
    ''' </summary>
    ''' <returns>
    ''' Boolean
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
                                        ByVal fX As Single, ByVal fY As Single, _
                                        ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                        ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 9
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs
        ' Modifie the linea based on its selection
        Dim sngX, sngY As Single

        Try

            If Not mbMouseIn Then Exit Function
            ' Check the picture
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            MouseMove = True

            ' This first Draw erases the XOR image at the old position. The Draw after the
            ' coordinate update paints the new one. Both calls must stay paired around the update.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' Vede se l'utente vuole che la linea sia ancorata a qualche prezzo quando arriva in alto o in basso
            Dim bMagnet As Boolean = (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2) And _
                                      Not moPCD Is Nothing AndAlso moPCD.PriceMagnet

            ' Prende le coordinate TBO (e le coordinate valori)
            moPCD.PointDevToUser(fX, fY, sngX, sngY, bMagnet, CType(mlScale, enuPCDChartZone))
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = sngX
                    mfY1 = sngY
                Case enuSelect.enuSelectPoint2
                    mfX2 = sngX
                    mfY2 = sngY
                Case enuSelect.enuSelectAll
                    ' Moving the whole study shifts both ends by the mouse delta since the last
                    ' event. For example, a last X of 10 and a current X of 12 add 2 to both mfX1
                    ' and mfX2.
                    mfX1 = mfX1 + (sngX - mfX)
                    mfY1 = mfY1 + (sngY - mfY)
                    mfX2 = mfX2 + (sngX - mfX)
                    mfY2 = mfY2 + (sngY - mfY)
            End Select
            mfX = sngX
            mfY = sngY

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                      Err.Number, _
                      Err.Description, _
                      ex.StackTrace & vbNewLine & vbNewLine & _
                      "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                      False)
        End Try

    End Function

    ''' <summary>
    ''' Adjust the graph after a mouse up
    ''' </summary>
    ''' <returns>
    ''' Boolean:
    ''' True = Has received the mouse move
    ''' False = No action taken
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
                                      ByVal fX As Single, ByVal fY As Single, _
                                      ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                      ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 10
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            If Not mbMouseIn Then Exit Function
            ' Check the PCD
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' The Draw must run while mbMouseIn is still True, so the XOR frame is erased.
            ' Clearing the flag afterwards makes the next Draw paint permanently with the copy
            ' pen.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            ' Restituisce comunque True se in precedenza ha ricevuto un mouse move
            ' Aggiorna le posizioni

            ' Adatta il punto ad una nuova posizione
            ' Considera la x come barra e non derta estensione
            mfX1 = CInt(mfX1)
            mfX2 = CInt(mfX2)

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' Parte come non variata la linea
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then moPCD.GraphChange(Me)

            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                      Err.Number, _
                      Err.Description, _
                      ex.StackTrace & vbNewLine & vbNewLine & _
                      "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                      False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the name of the object.
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks>
    ''' </remarks>
    Public Overrides ReadOnly Property Name() As String

        Get

            Dim sFileName As String = String.Empty
            Const lCurrFunc As Integer = 11
            Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

            Try

                Dim sName As String = "CDrawSettingsTironeLevels: "
                If Not moDP Is Nothing Then sName = sName & moDP.Symbol
                Name = sName

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
                LogError(ex, _
                           Err.Number, _
                           Err.Description, _
                           ex.StackTrace & vbNewLine & vbNewLine & _
                           "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                           False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Returns whether the Graph object is selected.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Property Selected() As Boolean

        Get

            Dim sFileName As String = String.Empty
            Const lCurrFunc As Integer = 12
            Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

            Try

                ' The getter reports mbSelected, which stays set after MouseUp while the handles
                ' are shown.
                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
                LogError(ex, _
                           Err.Number, _
                           Err.Description, _
                           ex.StackTrace & vbNewLine & vbNewLine & _
                           "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                           False)
            End Try

        End Get

        Set(ByVal Value As Boolean)

            Dim bRedraw As Boolean = mbSelected <> Value
            mbSelected = Value
            If bRedraw Then DrawSelection()

        End Set

    End Property

    ''' <summary>
    ''' Set the settings (not the dara) as specificed by Id.
    ''' </summary>
    ''' <param name="oValue">
    ''' .Value to give to the settings.
    ''' </param>
    ''' <remarks>
    ''' Useful to set the color, the type (TrendLine/vertical/horizontal line),
    ''' LineStyle and so on.
    ''' </remarks>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 13
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs
        Dim bChanged As Boolean

        Try

            Select Case nPropId

                Case 100
                    moSettings.lLineStyle = CInt(Value)

                Case 101
                    moSettings.lLineWidth = CInt(Value)

                Case 102
                    moSettings.lColor = CInt(Value)

                Case 103
                    ' Dates sent before a provider is attached are ignored, because they cannot be
                    ' converted to TBO.
                    If Not moDP Is Nothing Then mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)

                Case 104
                    If Not moDP Is Nothing Then mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)

                Case 105
                    mfY1 = CSng(Value)

                Case 106
                    mfY2 = CSng(Value)

                Case 107
                    moSettings.lTag = CInt(Value)

                Case enuGraphPropId.nGraphType
                    moSettings.GraphType = CType(Value, enuGraphType)

                Case enuGraphPropId.nChartZone
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)

                Case enuGraphPropId.nPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)

                Case enuGraphPropId.nCompression
                    moSettings.nCompression = CShort(Value)

                Case enuGraphPropId.sExchange
                    moSettings.sTPExchange = CStr(Value)

                Case enuGraphPropId.bShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    ' Of all the properties, only the across-timeframes switch notifies the
                    ' picture, because it changes which bars the stored dates map to.
                    bChanged = True

                ' These two ids are accepted and deliberately ignored.
                Case -9995
                Case -9994

            End Select

            If bChanged And Not moPCD Is Nothing Then moPCD.GraphChange(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Sub

    ''' <summary>
    '''  Assigns to an the status of the object previously retrieved by the GetSettings() function.
    ''' </summary>
    ''' <param name="oValue">
    ''' Status of the object.
    ''' </param>
    ''' <remarks>
    ''' Previously saved through the GetSettings() function.
    ''' </remarks>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 15
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            moSettings.LoadFromBinary(oValue)

            ' Check if is a real line (has minimum two point defined)
            mbRealLine = moSettings.nRealLine
            ' Check if we are loading this object from a Connection String
            If mbRealLine And Not moDP Is Nothing And moSettings.dX1 <> DateTime.FromOADate(0) And moSettings.dX2 <> DateTime.FromOADate(0) Then

                ' Take TBO values starting from settings
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Sub

    ''' <summary>
    ''' Assigns a value (String, Number, an object) to the object that will identify the object.
    ''' </summary>
    ''' <remarks>
    ''' Usually is the study name bound to the Graph.
    ''' </remarks>
    Public Overrides Sub SetTag(ByVal oValue As Object)

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 14
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the type of Graph object.
    ''' </summary>
    ''' <value >
    ''' Enumerable
    ''' </value>
    Public Overrides ReadOnly Property Type() As EldeLin.enuGraphType

        Get

            Dim sFileName As String = String.Empty
            Const lCurrFunc As Integer = 16
            Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

            Try

                ' return the type by its id
                Type = enuGraphType.enuGraphTypeTironeLevels

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
                LogError(ex, _
                           Err.Number, _
                           Err.Description, _
                           ex.StackTrace & vbNewLine & vbNewLine & _
                           "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                           False)
            End Try

        End Get

    End Property

    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, _
                                     ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                     ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 16

        Try

            ' Esce se i componenti non sono inizializzati
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' Checks the selected area of the line.
            Return (DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False) <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)

            LogError(ex, _
                     Err.Number, _
                     Err.Description, _
                     ex.StackTrace & vbNewLine & vbNewLine & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, False)

        End Try

    End Function

    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Dim sFileName As String = String.Empty
        Const lCurrFunc As Integer = 18
        Const lCurrAppl As Integer = modGraphConst.constAppId + modGraphConst.constNSGraphs

        Try

            ' The trend-line settings form is reused, with its caption changed. The result reports
            ' whether the user changed anything.
            Using f As New OSGraphs.frmTrendLineSet
                f.Initialize(Me, moPCD)
                f.Text = TL("Tirone Levels Study Settings")
                f.ShowDialog()
                DoSettings = f.SettingsChanged
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFileName)
            LogError(ex, _
                       Err.Number, _
                       Err.Description, _
                       ex.StackTrace & vbNewLine & vbNewLine & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFileName, _
                       False)
        End Try

    End Function

#Region "Private Procedures"

    ''' <summary>
    ''' Draw the selection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DrawSelection()

        Dim sgTempX2 As Single
        Dim sgTempY2 As Single
        Dim nDrawMode As enuPCDDrawMode
        Dim lLineStyle As enuLineStyle
        Dim nLineWidth As Short
        Dim sgX1 As Single
        Dim sgY1 As Single

        ' Write Selection
        sgX1 = moPCD.XUserToDev(mfX1, CType(mlScale, enuPCDChartZone))
        sgY1 = moPCD.YUserToDev(mfY1, CType(mlScale, enuPCDChartZone))
        sgTempX2 = moPCD.XUserToDev(mfX2, CType(mlScale, enuPCDChartZone))
        sgTempY2 = moPCD.YUserToDev(mfY2, CType(mlScale, enuPCDChartZone))
        nDrawMode = moPCD.DrawMode
        lLineStyle = moPCD.LineStyle
        nLineWidth = moPCD.LineWidth
        moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0

        ' Handles are circles of plus or minus 3 device units around each endpoint, the same
        ' tolerance DoSelection uses to hit them. DrawScale 0 means these coordinates are in
        ' device units.
        moPCD.Line(enuLineFlags.B, sgX1 - 3, sgY1 - 3, sgX1 + 3, sgY1 + 3, 0, HighLightColor(moPCD.BackColor))
        ' A study typed as a horizontal line gets only the first handle.
        If moSettings.GraphType <> enuGraphType.enuGraphTypeSupport Then moPCD.Line(enuLineFlags.B, sgTempX2 - 3, sgTempY2 - 3, sgTempX2 + 3, sgTempY2 + 3, 0, HighLightColor(moPCD.BackColor))

        ' Line style, width and draw mode are restored, but ForeColor is left as set and DrawScale
        ' stays 0.
        moPCD.LineStyle = lLineStyle
        moPCD.LineWidth = nLineWidth
        moPCD.DrawMode = nDrawMode

    End Sub

    ''' <summary>
    ''' Set the default settings.
    ''' </summary>
    ''' <param name="abySettings"></param>
    ''' <remarks></remarks>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        ' Create a new TrendLine
        Dim oTempTL As New CDrawSettingsTironeLevels
        oTempTL.LoadFromBinary(abySettings)

        With moSettings

            ' Set the default otions parameters based from TrendLine
            .lColor = oTempTL.lColor
            .lLineStyle = oTempTL.lLineStyle
            .lLineWidth = oTempTL.lLineWidth
            .bShowAcrossTimeframes = oTempTL.bShowAcrossTimeframes

        End With

    End Sub

    ''' <summary>
    ''' Performs the hit-test and moves the vertex under the Mouse.
    ''' </summary>
    ''' <param name="x">
    ''' Gets the x-coordinate of a device.
    ''' </param>
    ''' <param name="y">
    ''' Gets the y-coordinate of the device.
    ''' </param>
    ''' <param name="fOri_X"></param>
    ''' <param name="fOri_Y"></param>
    ''' <param name="fWidth"></param>
    ''' <param name="fHeight"></param>
    ''' <returns>enuSelectXX</returns>
    ''' <remarks></remarks>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, _
                                 ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                 ByVal fWidth As Single, ByVal fHeight As Single, _
                                 Optional ByRef bBoxes As Boolean = True) As enuSelect

        DoSelection = enuSelect.enuSelectNone

        ' A study not yet placed claims every click as a point-2 drag. This lets the first
        ' MouseDown anchor it and the following moves stretch it.
        If Not mbRealLine Then
            ' The line is fake
            Return enuSelect.enuSelectPoint2
        End If


        ' Locates the points to move
        Dim sgX1 As Single
        Dim sgY1 As Single
        Dim sgX2 As Single
        Dim sgY2 As Single
        sgX1 = moPCD.XUserToDev(mfX1, mlScale)
        sgY1 = moPCD.YUserToDev(mfY1, mlScale)
        sgX2 = moPCD.XUserToDev(mfX2, mlScale)
        sgY2 = moPCD.YUserToDev(mfY2, mlScale)

        Dim oTop As Single = moPCD.YUserToDev(mfYTop, mlScale)
        Dim oCenter As Single = moPCD.YUserToDev(mfYCenter, mlScale)
        Dim oLow As Single = moPCD.YUserToDev(mfYLow, mlScale)

        ' Verifies box hit-test
        Dim sgXa1 As Single
        Dim sgYa1 As Single
        Dim sgXa2 As Single
        Dim sgYa2 As Single
        sgXa1 = fOri_X
        sgYa1 = fOri_Y
        sgXa2 = fOri_X + fWidth
        sgYa2 = fOri_Y + fHeight

        ' Verifica l'intersezione dei box
        If x >= Math.Min(sgXa1, sgXa2) And x <= Math.Max(sgXa1, sgXa2) And _
            y >= Math.Min(sgYa1, sgYa2) And y <= Math.Max(sgYa1, sgYa2) Then

            ' Handles are tested before the lines, so a click near an endpoint resizes rather than
            ' moves. When both handles overlap, point 1 wins.
            If bBoxes And Math.Abs(x - sgX1) <= 3 And Math.Abs(y - sgY1) <= 3 Then
                ' Selected first point
                DoSelection = enuSelect.enuSelectPoint1
            ElseIf bBoxes And Math.Abs(x - sgX2) <= 3 And Math.Abs(y - sgY2) <= 3 Then
                ' Selected second point
                DoSelection = enuSelect.enuSelectPoint2
            ElseIf PointOnSegment(x, y, sgX1, oTop, sgX2, oTop, 4) OrElse _
                PointOnSegment(x, y, sgX1, oCenter, sgX2, oCenter, 4) OrElse _
                PointOnSegment(x, y, sgX1, oLow, sgX2, oLow, 4) Then
                ' Selected line only
                DoSelection = enuSelect.enuSelectAll
            End If

        End If

    End Function

    ''' <summary>
    ''' Calculates the vertices of the Tirone Levels
    ''' </summary>
    ''' <param name="fY1"></param>
    ''' <param name="fY2"></param>
    ''' <param name="fY3"></param>
    ''' <remarks></remarks>
    Private Sub CalculateTironeLines(ByRef fY1 As Single, ByRef fY2 As Single, ByRef fY3 As Single)

        Dim fMax, fMin As Single
        Dim lRec1 As Integer = moDP.FindRecordByTBO(CInt(mfX1))
        Dim lRec2 As Integer = moDP.FindRecordByTBO(CInt(mfX2))

        ' Both record indexes are clamped into 0 to NumRec - 1, so bars off either end of the data
        ' use the first or last record. Draw exits when NumRec is 0, so NumRec - 1 is never
        ' negative here.
        If lRec1 < 0 Then lRec1 = 0
        If lRec2 < 0 Then lRec2 = 0
        If lRec1 >= moDP.NumRec Then lRec1 = moDP.NumRec - 1
        If lRec2 >= moDP.NumRec Then lRec2 = moDP.NumRec - 1

        ' When both ends resolve to the same record, the three outputs are left exactly as the
        ' caller passed them. Draw passes fresh locals, so they stay 0.
        If lRec1 = lRec2 Then
            ' Do nothing. Scale is wrong ...
            Exit Sub
        Else
            fMax = moDP.High(lRec1)
            fMin = moDP.Low(lRec1)
        End If

        ' Cerca il valore massimo e il valore minimo nel range prescelto
        Dim lRec As Integer
        ' The scan is inclusive of both end bars and uses Min/Max, so the result does not depend
        ' on which endpoint lies further left.
        For lRec = Math.Min(lRec1, lRec2) To Math.Max(lRec1, lRec2)
            If fMax < moDP.High(lRec) Then fMax = moDP.High(lRec)
            If fMin > moDP.Low(lRec) Then fMin = moDP.Low(lRec)
        Next

        ' Calculates the TL levels
        fY1 = fMax - ((fMax - fMin) / 3)
        fY2 = fMin + ((fMax - fMin) / 2)
        fY3 = fMin + ((fMax - fMin) / 3)

    End Sub

#End Region

    Public Sub New()
        moSettings = New CDrawSettingsTironeLevels
    End Sub

End Class
